/*
 * Exercises the rule runtime objects: CadDoc for file names, save and launch, and CadDrawing with
 * its sheets for sheet size, views, title blocks and borders. Some tests build the objects
 * directly around StandInDocument and StandInDrawingDocument on a StandInServer. Others run rule
 * text through a freshly activated PluginServer so ThisDoc and ThisDrawing are reached from inside
 * a rule. Drawing builds the shared sample drawing, whose sheet values are in centimetres while
 * values given through ICadDrawingSheet are in the document's millimetres. The last tests cover
 * DpiConverter and the occurrence, property and balloon helpers.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using Autodesk.iLogic.Interfaces;
using Autodesk.iLogic.Runtime;
using Inventor;
using Xunit;

public class RuntimeObjectTests
{
	/// <summary>
	/// Each test instance gets its own GUID-named folder, so files written by one test do not exist
	/// for another.
	/// </summary>
	private readonly string m_folder = Path.Combine(Path.GetTempPath(), "rt" + Guid.NewGuid().ToString("N"));
	private readonly StandInServer m_server = new StandInServer();

	public RuntimeObjectTests()
	{
		Directory.CreateDirectory(m_folder);
	}

	private string InFolder(string name)
	{
		return Path.Combine(m_folder, name);
	}

	// A drawing in millimetres with an A3 sheet holding a centred view and a symbol in its top right corner.
	private StandInDrawingDocument Drawing(out Sheet sheet)
	{
		// The sheet works in centimetres: A3 is 42 by 29.7. The view sits at the centre (21, 14),
		// and the 4 by 3.4 symbol at (40, 28) is near the top right corner.
		var doc = new StandInDrawingDocument(InFolder("plan.idw"), UnitsTypeEnum.kMillimeterLengthUnits) { Parent = m_server };
		sheet = doc.AddSheet("Sheet:1", 0, 0);
		sheet.Size = DrawingSheetSizeEnum.kA3DrawingSheetSize;
		sheet.DrawingViews.Add(new DrawingView { Name = "Front", Position = new Point2d { X = 21, Y = 14 }, Width = 10, Height = 8,
			ReferencedDocumentDescriptor = new DocumentDescriptor { ReferencedDocument = new StandInDocument(InFolder("part.ipt")) } });
		sheet.SketchedSymbols.Add(new SketchedSymbol { Name = "Stamp", Position = new Point2d { X = 40, Y = 28 }, Width = 4, Height = 3.4 });
		doc.AddSheet("Sheet:2", 42, 29.7);
		// ANSI prompts for Title then Author; this order decides where SetTitleBlock puts its
		// values.
		doc.TitleBlockDefinitions.Add(new TitleBlockDefinition { Name = "ANSI", PromptedFields = new[] { "Title", "Author" } });
		doc.TitleBlockDefinitions.Add(new TitleBlockDefinition { Name = "Plain" });
		doc.BorderDefinitions.Add(new BorderDefinition { Name = "Default Border" });
		return doc;
	}

	[Fact]
	public void D1_FileNameForms()
	{
		m_server.DesignProjectManager.ActiveDesignProject.WorkspacePath = "/projects/ws";
		ICadDoc thisDoc = new CadDoc(new StandInDocument(InFolder("bracket.ipt")) { Parent = m_server });
		Assert.Equal("bracket", thisDoc.get_FileName());
		Assert.Equal("bracket.ipt", thisDoc.get_FileName(true));
		Assert.Equal(m_folder, thisDoc.Path);
		Assert.Equal(InFolder("bracket"), thisDoc.get_PathAndFileName());
		Assert.Equal(InFolder("bracket.ipt"), thisDoc.get_PathAndFileName(true));
		Assert.Equal(InFolder("bracket.pdf"), thisDoc.ChangeExtension("pdf"));
		Assert.Equal("/projects/ws", thisDoc.WorkspacePath);

		// A document with an empty full file name gives empty results for both name forms.
		ICadDoc unsaved = new CadDoc(new StandInDocument(""), (InventorServer)m_server);
		Assert.Equal("", unsaved.get_FileName(true));
		Assert.Equal("", unsaved.get_PathAndFileName());
	}

	/// <summary>
	/// NoInlining keeps each recursive call as its own stack frame, so Save runs five frames below
	/// the handler-shaped method instead of being called from it directly.
	/// </summary>
	[MethodImpl(MethodImplOptions.NoInlining)]
	private static void Nested(int depth, Action action)
	{
		if (depth == 0)
			action();
		else
			Nested(depth - 1, action);
	}

	// Has the frame signature of the host's parameter-change handler.
	private static void ParameterChanged(_Document doc, Parameter parameter, EventTimingEnum timing, NameValueMap context, out HandlingCodeEnum handling)
	{
		handling = HandlingCodeEnum.kEventHandled;
		Nested(5, () => new CadDoc((Document)doc).Save());
	}

	[Fact]
	public void D1_SaveIsRefusedInsideAParameterChangeHandler()
	{
		// Outside a handler Save goes through and SaveCount becomes 1.
		var doc = new StandInDocument(InFolder("bracket.ipt")) { Dirty = true };
		new CadDoc(doc).Save();
		Assert.Equal(1, doc.SaveCount);

		HandlingCodeEnum handling;
		// Inside the handler-shaped frame Save throws an ArgumentException naming ThisDoc.Save,
		// and SaveCount stays at 1.
		var error = Assert.Throws<ArgumentException>(() => ParameterChanged(doc, new Parameter(), EventTimingEnum.kAfter, new NameValueMap(), out handling));
		Assert.Contains("ThisDoc.Save", error.Message);
		Assert.Equal(1, doc.SaveCount);
	}

	[Fact]
	public void D1_LaunchOpensHostFilesRelativeToTheDocument()
	{
		File.WriteAllText(InFolder("other.iam"), "");
		m_server.Documents.Add(new StandInAssemblyDocument(InFolder("other.iam")));
		var thisDoc = new CadDoc(new StandInDocument(InFolder("bracket.ipt")), (InventorServer)m_server);

		// The name is resolved against the document's folder and opened through the server's
		// Documents with the "<Master>" suffix kept. The returned process is the current one.
		Assert.Equal(Process.GetCurrentProcess().Id, thisDoc.Launch("other.iam<Master>").Id);
		Assert.Equal(new[] { InFolder("other.iam<Master>") }, m_server.Documents.Opened);
		// A file that does not exist throws, and the message starts with the name as given.
		var error = Assert.Throws<ArgumentException>(() => thisDoc.Launch("missing.txt"));
		Assert.StartsWith("ThisDoc.Launch: cannot launch 'missing.txt'.", error.Message);
	}

	// Runs the rule's text on the document through the add-in, as the host example does.
	private bool RunThroughAddIn(Document doc, string ruleText)
	{
		// A new add-in is activated on m_server for each call and deactivated in finally even when
		// the rule throws.
		var addIn = new Autodesk.iLogic.Plugin.PluginServer();
		addIn.Activate(new StandInAddInSite(m_server), true);
		try
		{
			return ((Autodesk.iLogic.Core.iLogicAutomation)addIn.Automation).RunRuleText(doc, "rule", ruleText);
		}
		finally
		{
			addIn.Deactivate();
		}
	}

	[Fact]
	public void D1_RuleReadsThisDocThroughTheAddIn()
	{
		m_server.DesignProjectManager.ActiveDesignProject.WorkspacePath = "/projects/ws";
		File.WriteAllText(InFolder("other.ipt"), "");
		var doc = new StandInDocument(InFolder("bracket.ipt"));
		Assert.True(RunThroughAddIn(doc, "ThisDoc.Launch(\"other.ipt\")\n" +
			"ThisDocument.DisplayName = ThisDoc.get_FileName(False) & \"|\" & ThisDoc.Path & \"|\" & ThisDoc.WorkspacePath"));
		Assert.Equal("bracket|" + m_folder + "|/projects/ws", doc.DisplayName);
		Assert.Equal(new[] { InFolder("other.ipt") }, m_server.Documents.Opened);
	}

	[Fact]
	public void D2_RuleChangesTheActiveSheetThroughTheAddIn()
	{
		Sheet sheet;
		StandInDrawingDocument doc = Drawing(out sheet);
		// Width is read in the document's millimetres, so after the change to A2 it rounds to 594.
		Assert.True(RunThroughAddIn(doc, "ThisDrawing.ActiveSheet.ChangeSize(\"A2\", True)\n" +
			"ThisDocument.DisplayName = ThisDrawing.ActiveSheet.Name & \"|\" & Math.Round(ThisDrawing.ActiveSheet.Width)"));
		Assert.Equal("Sheet:1|594", doc.DisplayName);
		Assert.Equal(DrawingSheetSizeEnum.kA2DrawingSheetSize, sheet.Size);
	}

	[Fact]
	public void D2_SheetsByNameAndNotADrawing()
	{
		Sheet first;
		StandInDrawingDocument doc = Drawing(out first);
		ICadDrawing thisDrawing = new CadDrawing(doc, (InventorServer)m_server);
		// ActiveSheet wraps the document's active sheet object, and get_Sheet returns the same
		// wrapper on each call for a name.
		Assert.Same(first, thisDrawing.ActiveSheet.Sheet);
		Assert.Same(thisDrawing.get_Sheet("Sheet:2"), thisDrawing.get_Sheet("Sheet:2"));
		// ModelDocument is the document referenced by the drawing's only view, part.ipt.
		Assert.Equal("part.ipt", thisDrawing.ModelDocument.DisplayName);
		Assert.Equal("ThisDrawing.Sheet: sheet 'Sheet:9' not found.",
			Assert.Throws<ArgumentException>(() => thisDrawing.get_Sheet("Sheet:9")).Message);

		// Building a CadDrawing on a part does not fail; the error comes on first access to
		// ActiveSheet.
		ICadDrawing notADrawing = new CadDrawing(new StandInDocument(InFolder("bracket.ipt")), (InventorServer)m_server);
		Assert.Equal("ThisDrawing: document 'bracket.ipt' is not a drawing.",
			Assert.Throws<ArgumentException>(() => notADrawing.ActiveSheet).Message);
	}

	[Fact]
	public void D2_TitleBlockFromTheResourceFile()
	{
		Sheet sheet;
		StandInDrawingDocument doc = Drawing(out sheet);
		var thisDrawing = new CadDrawing(doc, (InventorServer)m_server) { ResourceFileName = "standard.idw" };
		ICadDrawingSheet cadSheet = thisDrawing.ActiveSheet;
		// With no such file in the document's folder, setting a title block fails with a resource
		// file message.
		Assert.Contains("drawing resource file", Assert.Throws<ArgumentException>(() => cadSheet.TitleBlock = "ISO").Message);

		File.WriteAllText(InFolder("standard.idw"), "");
		m_server.Documents.Add(new StandInDocument(InFolder("standard.idw")));
		// An open document that is not a drawing cannot serve as the resource file.
		Assert.Contains("cannot open resource file", Assert.Throws<ArgumentException>(() => cadSheet.TitleBlock = "ISO").Message);

		m_server.Documents.Clear();
		var resources = new StandInDrawingDocument(InFolder("standard.idw"), UnitsTypeEnum.kMillimeterLengthUnits);
		resources.TitleBlockDefinitions.Add(new TitleBlockDefinition { Name = "ISO" });
		m_server.Documents.Add(resources);
		cadSheet.TitleBlock = "ISO";
		Assert.Equal("ISO", cadSheet.TitleBlock);
		// The ISO definition is copied into the drawing as its own object, not shared with the
		// resource file.
		Assert.NotSame(resources.TitleBlockDefinitions["ISO"], doc.TitleBlockDefinitions["ISO"]);
		Assert.Equal("Sheet.TitleBlock: title block 'DIN' not found in file '" + InFolder("standard.idw") + "'.",
			Assert.Throws<ArgumentException>(() => cadSheet.TitleBlock = "DIN").Message);
	}

	[Fact]
	public void D3_ChangeSizeByValueMovesTheEdgeItems()
	{
		Sheet sheet;
		StandInDrawingDocument doc = Drawing(out sheet);
		ICadDrawingSheet cadSheet = new CadDrawing(doc, (InventorServer)m_server).ActiveSheet;
		Assert.Equal("A3", cadSheet.Size);

		// Arguments are height 400 and width 600 in mm, so the sheet becomes 60 by 40 cm and
		// custom size. The width grows by 18, moving the symbol's X from 40 to 58, and the height
		// grows by 10.3, moving Y from 28 to 38.3. The centred view stays at X 21.
		cadSheet.ChangeSize(400, 600, true);
		Assert.Equal(DrawingSheetSizeEnum.kCustomDrawingSheetSize, sheet.Size);
		Assert.Equal(400, cadSheet.Height, 6);
		Assert.Equal(60, sheet.Width, 6);
		Assert.Equal(58, sheet.SketchedSymbols["Stamp"].Position.X, 6);
		Assert.Equal(38.3, sheet.SketchedSymbols["Stamp"].Position.Y, 6);
		Assert.Equal(21, sheet.DrawingViews["Front"].Position.X, 6);

		// The tiny change moves the symbol by far less than the checked precision, and false as
		// the last argument leaves items in place, so X stays 58.
		cadSheet.ChangeSize(400.000001, 600, true);
		cadSheet.ChangeSize(500, 700, false);
		Assert.Equal(58, sheet.SketchedSymbols["Stamp"].Position.X, 6);
	}

	[Fact]
	public void D3_ChangeSizeByName()
	{
		Sheet sheet;
		StandInDrawingDocument doc = Drawing(out sheet);
		var thisDrawing = new CadDrawing(doc, (InventorServer)m_server);
		ICadDrawingSheet cadSheet = thisDrawing.ActiveSheet;
		// Size names are matched without regard to case. A2 is 59.4 cm wide, so the symbol moves
		// 17.4 from 40 to 57.4.
		cadSheet.ChangeSize("a2", true);
		Assert.Equal("A2", cadSheet.Size);
		Assert.Equal(57.4, sheet.SketchedSymbols["Stamp"].Position.X, 6);
		// The partial name "12 x" selects the 12x18 inch size.
		cadSheet.ChangeSize("12 x", false);
		Assert.Equal(DrawingSheetSizeEnum.k12x18InDrawingSheetSize, sheet.Size);
		Assert.Equal("Sheet.ChangeSize: 'G' has no corresponding sheet size enumeration value.",
			Assert.Throws<ArgumentException>(() => cadSheet.ChangeSize("G", true)).Message);

		// Another ordinary sheet is activated before its size changes.
		ICadDrawingSheet second = thisDrawing.get_Sheet("Sheet:2");
		second.ChangeSize("A4", false);
		Assert.Same(second.Sheet, doc.ActiveSheet);
	}

	[Fact]
	public void D3_ViewsTitleBlockAndBorder()
	{
		Sheet sheet;
		StandInDrawingDocument doc = Drawing(out sheet);
		// KeepExtraResources false makes the sheet drop a title block definition it no longer
		// uses, so ANSI is gone after switching to Plain.
		var thisDrawing = new CadDrawing(doc, (InventorServer)m_server) { KeepExtraResources = false };
		ICadDrawingSheet cadSheet = thisDrawing.get_Sheet("Sheet:1");
		ICadDrawingView front = cadSheet.get_View("Front");
		// get_View returns the same wrapper on each call, and the name match is case-sensitive, so
		// "front" is not found.
		Assert.Same(front, cadSheet.get_View("Front"));
		Assert.Equal("part.ipt", front.ModelDocument.DisplayName);
		Assert.Equal("Sheet.View: view 'front' not found on the sheet.",
			Assert.Throws<ArgumentException>(() => cadSheet.get_View("front")).Message);

		Assert.Equal("", cadSheet.TitleBlock);
		// Values are given as name and value pairs and stored in the definition's prompt order,
		// Title then Author.
		cadSheet.SetTitleBlock("ANSI", "Author", "Kim", "Title", "Bracket");
		Assert.Equal(new[] { "Bracket", "Kim" }, sheet.TitleBlock.PromptedValues);
		cadSheet.TitleBlock = "Plain";
		Assert.Equal("Plain", cadSheet.TitleBlock);
		Assert.False(doc.TitleBlockDefinitions.Exists(d => d.Name == "ANSI"));
		Assert.Equal("Sheet.TitleBlock: title block 'ISO' not found.",
			Assert.Throws<ArgumentException>(() => cadSheet.TitleBlock = "ISO").Message);

		cadSheet.Border = "Default Border";
		Assert.Equal("Default Border", cadSheet.Border);
		Assert.Contains("border 'Wide'", Assert.Throws<ArgumentException>(() => cadSheet.SetBorder("Wide")).Message);
	}

	[Fact]
	public void D4_DpiConverter()
	{
		var converter = new DpiConverter(new[] { 1.5, 1.25 });
		// 120 dpi is 1.25 times 96, and 15 times 1.25 is 18.75, which comes out as 18.
		Assert.Equal(18, DpiConverter.DipToPixels(15, 120.0));
		// The X factor is 1.5: 15 becomes 22.5, giving 22. The other results show fractions being
		// dropped as well: 100 divided by 1.5 gives 66, and 10 times 1.25 gives 12.
		Assert.Equal(22, converter.DipToPixelsInX(15));
		Assert.Equal(new Size(66, 80), converter.SizeToDip(new Size(100, 100)));
		Assert.Equal(new Point(15, 12), converter.PointFromDip(new Point(10, 10)));
		Assert.Equal(new[] { 1.5, 1.25 }, converter.DipToPixelsConversionFactors);
		Assert.Equal(new[] { 1.0, 1.0 }, new DpiConverter(new System.Windows.Forms.Control()).DipToPixelsConversionFactors);
	}

	[Fact]
	public void D4_PropertyValuesOccurrencesAndBalloons()
	{
		var bolt = new ComponentOccurrence { Name = "Bolt:1", Definition = new ComponentDefinition() };
		// A property is read by name, and a name the object lacks gives null.
		Assert.Same(bolt, iLogic.CadObjectUtil.GetPropertyValue(new Edge { ContainingOccurrence = bolt }, "ContainingOccurrence"));
		Assert.Null(iLogic.CadObjectUtil.GetPropertyValue(bolt, "Missing"));
		// The component is the occurrence that contains the curve's model edge; a curve without
		// model geometry gives null.
		Assert.Same(bolt, BalloonUtil.GetCurveComponent(new DrawingCurve { ModelGeometry = new Edge { ContainingOccurrence = bolt } }));
		Assert.Null(BalloonUtil.GetCurveComponent(new DrawingCurve()));

		var sub = new AssemblyComponentDefinition();
		sub.Occurrences.Add(bolt);
		var hidden = new AssemblyComponentDefinition();
		hidden.Occurrences.Add(new ComponentOccurrence { Name = "Nut:1", Definition = new ComponentDefinition() });
		var top = new StandInAssemblyDocument(InFolder("top.iam"));
		top.ComponentDefinition.Occurrences.Add(new ComponentOccurrence { Name = "Frame:1", Definition = new ComponentDefinition() });
		top.ComponentDefinition.Occurrences.Add(new ComponentOccurrence { Name = "Sub:1", Definition = sub });
		top.ComponentDefinition.Occurrences.Add(new ComponentOccurrence { Name = "Off:1", Definition = hidden, Suppressed = true });
		// The search goes into sub-assemblies and ignores case. Nut:1 is not found because its
		// parent occurrence Off:1 is suppressed.
		Assert.Same(bolt, AssemblyUtil.FindOccurrence(top, "bolt:1"));
		Assert.Null(AssemblyUtil.FindOccurrence(top, "Nut:1"));

		var row = new BOMRow();
		row.ComponentDefinitions.Add(sub);
		var balloon = new Balloon { Attached = true };
		balloon.BalloonValueSets.Add(new BalloonValueSet { ReferencedRow = new DrawingBOMRow { Custom = true } });
		balloon.BalloonValueSets.Add(new BalloonValueSet { ReferencedRow = new DrawingBOMRow { BOMRow = row } });
		// The custom row contributes nothing, so only the BOM row's definition is returned, and a
		// bare balloon gives null.
		Assert.Equal(new ComponentDefinition[] { sub }, BalloonUtil.GetComponentDefinitions(balloon));
		Assert.Null(BalloonUtil.GetComponentDefinitions(new Balloon()));
	}
}
