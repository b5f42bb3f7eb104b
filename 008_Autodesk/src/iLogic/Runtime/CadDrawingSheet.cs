using System;
using System.Collections.Generic;
using System.Globalization;
using iLogic;
using Inventor;
using Autodesk.iLogic.Interfaces;
using Autodesk.iLogic.Runtime.Resources;
namespace Autodesk.iLogic.Runtime
{
	/// <summary>
	/// Class to wrap a CAD drawing sheet.
	/// </summary>
	public class CadDrawingSheet : Autodesk.iLogic.Interfaces.ICadDrawingSheet
	{
		#region Private fields and constructor

		private Sheet m_sheet;
		private CadDrawing m_cadDrawing;
		private DrawingDocument m_doc;
		private InventorServerObject m_app;
		/// <summary>
		/// Filled once by the static constructor and shared by all sheets.
		/// </summary>
		private static Dictionary<DrawingSheetSizeEnum, string> SizeNameTable;
		private Dictionary<DrawingView, CadDrawingView> m_cadViews = new Dictionary<DrawingView, CadDrawingView>();

		public CadDrawingSheet(CadDrawing cadDrawing, Sheet sheet, Application app)
			: this(cadDrawing, sheet, app as InventorServerObject)
		{ }

		/// <summary>
		/// Instantiates a CadDrawingSheet for a sheet of the drawing.
		/// </summary>
		/// <param name="cadDrawing">The CadDrawing object this sheet belongs to</param>
		/// <param name="sheet">The DrawingSheet object in the ActiveDocument</param>
		public CadDrawingSheet(CadDrawing cadDrawing, Sheet sheet, InventorServerObject server)
		{
			m_cadDrawing = cadDrawing;
			m_sheet = sheet;
			m_doc = m_cadDrawing.Document;
			m_app = server;
		}

		#endregion

		#region ICadDrawingSheet members

		/// <summary>
		/// Changes the sheet size and keeps the edge items updated to the new size.
		/// </summary>
		/// <param name="customHeight">The custom height to change the sheet to.</param>
		/// <param name="customWidth">The custom width to change the sheet to.</param>
		/// <param name="moveBorderItems">If true the border items are updated otherwise false.</param>
		public void ChangeSize(double customHeight, double customWidth, bool MoveBorderItems)
		{
			ActivateSheetIfRequired();
			UnitsOfMeasure uom = m_doc.UnitsOfMeasure;
			// Callers pass sizes in the document's length units, while the sheet stores database
			// units; both the comparison and the assignment below use database units.
			customHeight = uom.ConvertUnits(customHeight, uom.LengthUnits, UnitsTypeEnum.kDatabaseLengthUnits);
			customWidth = uom.ConvertUnits(customWidth, uom.LengthUnits, UnitsTypeEnum.kDatabaseLengthUnits);

			double tolerance = 1e-05;
			// A request within 1e-05 database units of the current size on both sides does
			// nothing, so the border items are not moved.
			if (Math.Abs(customHeight - m_sheet.Height) <= tolerance && Math.Abs(customWidth - m_sheet.Width) <= tolerance)
			{
				return;
			}
			// The edge items are captured before the resize, since they are located by the old
			// edges, and moved only after the new size is set.
			SideBoxes sideBoxes = new SideBoxes(m_sheet, SheetEdgeEpsilon());
			if (m_sheet.Size != DrawingSheetSizeEnum.kCustomDrawingSheetSize)
			{
				// The size must be custom before an arbitrary height and width can be set.
				m_sheet.Size = DrawingSheetSizeEnum.kCustomDrawingSheetSize;
			}
			m_sheet.Height = customHeight;
			m_sheet.Width = customWidth;
			if (MoveBorderItems)
			{
				sideBoxes.MoveToNewEdge(m_app);
			}
		}

		/// <summary>
		/// Changes the sheet size (to preset size), updates edge items to the new size.
		/// </summary>
		/// <param name="size">The size based on the SizeEnum.sizeName property where 'sizeName' can be: A0, A, B, A1, A2, A3, A4, C, D, E, F, Custom</param>
		/// <param name="moveBorderItems">When True, the border items are updated otherwise not updated.</param>
		public void ChangeSize(string size, bool MoveBorderItems)
		{
			ActivateSheetIfRequired();
			foreach (KeyValuePair<DrawingSheetSizeEnum, string> pair in SizeNameTable)
			{
				// Matches a full name ignoring case, or, for input longer than two characters, a
				// prefix: "12 x" selects "12 x 18 (inches)". Short names such as "A" must match
				// exactly so they do not pick "A0". The first match in table order wins, so
				// "Custom" resolves to the default-size entry.
				if
				(
					(string.Equals(pair.Value, size, StringComparison.OrdinalIgnoreCase))
					||
					(
						(!string.IsNullOrEmpty(size))
						&&
						(size.Length > 2)
						&&
						(pair.Value.StartsWith(size, StringComparison.OrdinalIgnoreCase))
					)
				)
				{
					ChangeSize(pair.Key, MoveBorderItems);
					return;
				}
			}

			// Null, empty or unmatched names throw.
			throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, ExceptionMsgs.SheetSizeNotValid, "Sheet.ChangeSize", size));
		}

		/// <summary>
		/// Gets the name of the sheet.
		/// </summary>
		public string Name
		{
			get
			{
				return m_sheet.Name;
			}
		}

		/// <summary>
		/// Gets the height of the sheet.
		/// </summary>
		public double Height
		{
			get
			{
				UnitsOfMeasure uom = m_doc.UnitsOfMeasure;
				return uom.ConvertUnits(m_sheet.Height, UnitsTypeEnum.kDatabaseLengthUnits, uom.LengthUnits);
			}
		}

		/// <summary>
		/// Gets the width of the sheet.
		/// </summary>
		public double Width
		{
			get
			{
				UnitsOfMeasure uom = m_doc.UnitsOfMeasure;
				return uom.ConvertUnits(m_sheet.Width, UnitsTypeEnum.kDatabaseLengthUnits, uom.LengthUnits);
			}
		}

		public Sheet Sheet
		{
			get
			{
				return m_sheet;
			}
		}
		/// <summary>
		/// Gets the named sheet size.
		/// </summary>
		public string Size
		{
			get
			{
				string size = string.Empty;
				// Sizes missing from the table are reported as "Custom".
				if (!SizeNameTable.TryGetValue(m_sheet.Size, out size))
				{
					size = "Custom";
				}
				return size;
			}
		}

		/// <summary>
		/// Gets a view on this sheet by name.
		/// </summary>
		public ICadDrawingView get_View(string viewName)
		{
			// Iterate through the DrawingViews of the Sheet to find the corresponding DrawingView.
			foreach (DrawingView view in m_sheet.DrawingViews)
			{
				// View names must match exactly, case included, unlike sheet sizes and occurrence
				// names.
				if (string.Equals(view.Name, viewName, StringComparison.Ordinal))
				{
					return LookUpView(view);
				}
			}

			throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, ExceptionMsgs.DrawingViewNotFound, "Sheet.View", viewName));
		}

		/// <summary>
		/// Gets and sets the TitleBlock name of this sheet.
		/// </summary>
		public string TitleBlock
		{
			get
			{
				return SheetTitleBlockAndBorder.GetTitleBlockName();
			}
			set
			{
				// Setting through the property passes no prompted entries.
				SheetTitleBlockAndBorder.SetTitleBlock(value, new string[0]);
			}
		}

		/// <summary>
		/// Gets and sets the Border name of this sheet.
		/// </summary>
		public string Border
		{
			get 
			{ 
				return SheetTitleBlockAndBorder.GetBorderName();
			}
			set
			{
				SheetTitleBlockAndBorder.SetBorder(value, new string[0]);
			}
		}

		/// <summary>
		/// Sets the title block of the sheet and provides the option to fill in the prompted entries of the title block.
		/// </summary>
		/// <param name="titleBlockName">The name of the title block to use or the path to the file.</param>
		/// <param name="promptedEntries">A string of form "fieldName1", "fieldValue1", "fieldName2", "fieldValue2", ...</param>
		public void SetTitleBlock(string titleBlockName, params string[] promptedEntries)
		{
			SheetTitleBlockAndBorder.SetTitleBlock(titleBlockName, promptedEntries);
		}

		/// <summary>
		/// Sets the border to the specified name or file path.
		/// </summary>
		/// <param name="borderName">The name of the border to use or the path to its resource file.</param>
		/// <param name="promptedEntries">A string of form "fieldName1", "fieldValue1", "fieldName2", "fieldValue2", ...</param>
		public void SetBorder(string borderName, params string[] promptedEntries)
		{
			SheetTitleBlockAndBorder.SetBorder(borderName, promptedEntries);
		}
		#endregion
		#region Private helper methods
		private void ChangeSize(DrawingSheetSizeEnum size, bool MoveBorderItems)
		{
			// Choosing the current preset again does nothing and moves no border items.
			if (m_sheet.Size == size)
			{
				return;
			}
			SideBoxes sideBoxes = new SideBoxes(m_sheet, SheetEdgeEpsilon());
			m_sheet.Size = size;
			if (MoveBorderItems)
			{
				sideBoxes.MoveToNewEdge(m_app);
			}
		}
		internal DrawingDocument Document
		{
			get
			{
				return m_doc;
			}
		}
		internal InventorServerObject InventorServerObject
		{
			get
			{
				return m_app;
			}
		}

		/// <summary>
		/// Fetch cached CadDrawingView or create a new CadDrawingView.
		/// </summary>
		private CadDrawingView LookUpView(DrawingView view)
		{
			CadDrawingView cadView;
			if (m_cadViews.TryGetValue(view, out cadView))
			{
				return cadView;
			}

			cadView = new CadDrawingView(view, this);
			m_cadViews[view] = cadView;
			return cadView;
		}

		/// <summary>
		/// Returns 1% of the larger of the sheet's sides.
		/// </summary>
		/// <returns>1% of the larger of the sheet sides.</returns>
		private double SheetEdgeEpsilon()
		{
			// Both sides are in database length units, so the tolerance is too: a 42 by 29.7 sheet
			// gives 0.42.
			double pMyHeight = m_sheet.Height;  // cm default length units for default length unit unittype
			double pMyWidth = m_sheet.Width;  // cm default length units for default length unit unittype
			double pUserTolerance = 0.01; // 1% error
			double pLargerSide = pMyHeight > pMyWidth ? pMyHeight : pMyWidth;
			return (pUserTolerance * pLargerSide);
		}

		/// <summary>
		/// Gets the title block and border on a sheet.
		/// </summary>
		private TitleBlockAndBorder SheetTitleBlockAndBorder
		{
			get
			{
				// A new wrapper is built on each access so it always picks up the drawing's
				// current resource file and keep-extra-resources setting.
				return new TitleBlockAndBorder(m_sheet, m_doc, m_app, m_cadDrawing.ResourceFileName, m_cadDrawing.KeepExtraResources);
			}
		}

		/// <summary>
		/// Activates the sheet if it is not the current sheet. Please Note that when called from add-ins
		/// it is important to activate the sheet before retreiving any other objects from the drawing document.
		/// </summary>
		/// <returns>True for the cases we have activated the sheet, false if the sheet was already in active state</returns>
		internal bool ActivateSheetIfRequired()
		{
			if (m_sheet == m_doc.ActiveSheet)
			{
				return false;
			}

			m_sheet.Activate();
			return true;
		}

		static CadDrawingSheet()
		{
			Dictionary<DrawingSheetSizeEnum, string> nameTable = new Dictionary<DrawingSheetSizeEnum, string>();
			// The default and custom sizes both map to "Custom", which is why a lookup by name
			// cannot return the custom enum value.
			nameTable.Add(DrawingSheetSizeEnum.kDefaultDrawingSheetSize, "Custom");
			nameTable.Add(DrawingSheetSizeEnum.kCustomDrawingSheetSize, "Custom");
			nameTable.Add(DrawingSheetSizeEnum.kADrawingSheetSize, "A");
			nameTable.Add(DrawingSheetSizeEnum.kBDrawingSheetSize, "B");
			nameTable.Add(DrawingSheetSizeEnum.kCDrawingSheetSize, "C");
			nameTable.Add(DrawingSheetSizeEnum.kDDrawingSheetSize, "D");
			nameTable.Add(DrawingSheetSizeEnum.kEDrawingSheetSize, "E");
			nameTable.Add(DrawingSheetSizeEnum.kFDrawingSheetSize, "F");
			nameTable.Add(DrawingSheetSizeEnum.kA0DrawingSheetSize, "A0");
			nameTable.Add(DrawingSheetSizeEnum.kA1DrawingSheetSize, "A1");
			nameTable.Add(DrawingSheetSizeEnum.kA2DrawingSheetSize, "A2");
			nameTable.Add(DrawingSheetSizeEnum.kA3DrawingSheetSize, "A3");
			nameTable.Add(DrawingSheetSizeEnum.kA4DrawingSheetSize, "A4");
			nameTable.Add(DrawingSheetSizeEnum.k12x18InDrawingSheetSize, "12 x 18 (inches)");
			nameTable.Add(DrawingSheetSizeEnum.k18x24InDrawingSheetSize, "18 x 24 (inches)");
			nameTable.Add(DrawingSheetSizeEnum.k24x36InDrawingSheetSize, "24 x 36 (inches)");
			nameTable.Add(DrawingSheetSizeEnum.k30x42InDrawingSheetSize, "30 x 42 (inches)");
			nameTable.Add(DrawingSheetSizeEnum.k36x48InDrawingSheetSize, "36 x 48 (inches)");
			nameTable.Add(DrawingSheetSizeEnum.k9x12InDrawingSheetSize, "9 x 12 (inches), Portrait");
			SizeNameTable = nameTable;
		}
		#endregion
	}
}
