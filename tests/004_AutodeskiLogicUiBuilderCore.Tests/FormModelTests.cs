/*
 * Checks the UI builder's form model: building nested form specifications, saving and loading them
 * through UiStorage, and renaming parameters and rules across a form. It also covers button
 * queries and removal, persisting form state to files and byte arrays, and unit conversions and
 * size constraints. A further test applies chained name changes to stored forms. SampleForm builds
 * the same nested tree each time, and each storage test gets its own folder from NewFolder so
 * saved forms do not meet.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using Autodesk.iLogic.UiBuilderCore.Data;
using Autodesk.iLogic.UiBuilderCore.Storage;
using Autodesk.iLogic.UiBuilderCore.Utilities;
using Xunit;

public class FormModelTests
{
	private static string NewFolder()
	{
		// A GUID-named folder keeps each storage test's forms apart.
		string dir = Path.Combine(Path.GetTempPath(), "uib" + System.Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(dir);
		return dir;
	}

	// A form with a group, a tab group with a page, rule and form buttons and parameter controls.
	private static FormSpecification SampleForm()
	{
		var form = new FormSpecification("Sizes");
		var group = new ControlGroupSpec { Name = "Main" };
		group.Add(new NumericParameterControlSpec { Name = "Length label", ParameterName = "Length" });
		group.Add(new BooleanParameterControlSpec { Name = "Flag", ParameterName = "Flag" });
		var tabs = new ControlTabGroupSpec { Name = "Tabs" };
		var page = new ControlGroupSpec { Name = "Page 1" };
		page.Add(new MultiValueTextParameterControlSpec { Name = "Material", ParameterName = "Material" });
		var button = new iLogicRuleControlSpec { Name = "Run Update", RuleName = "Update" };
		// A 3 by 2 bitmap gives the image a size that can be checked after the round trip.
		button.Image.Bitmap = new Bitmap(3, 2);
		page.Add(button);
		tabs.Add(page);
		form.Add(group);
		form.Add(tabs);
		form.Add(new FormButtonControlSpec { Name = "Other form" });
		form.Add(new TextPropertyControlSpec { Name = "Title", PropertySetName = "Summary", PropertyName = "Title" });
		return form;
	}

	[Fact]
	public void U1_FormSavedAndReadBackWithEveryKindOfSpec()
	{
		var storage = new UiStorage(NewFolder());
		FormSpecification form = SampleForm();
		// Guids are set before saving so the loaded group's Guid can be compared with the
		// original's.
		form.EnsureGuids();
		storage.Save(form);

		FormSpecification read = storage.Load("Sizes");
		Assert.Equal("Sizes", read.Name);
		var group = Assert.IsType<ControlGroupSpec>(read.Items[0]);
		Assert.Equal(form.Items[0].Guid, group.Guid);
		Assert.Equal("Length", Assert.IsType<NumericParameterControlSpec>(group.Items[0]).ParameterName);
		// Items[1] is the tab group; its first page holds Material at index 0 and the rule button
		// at index 1.
		var page = Assert.IsType<ControlGroupSpec>(Assert.IsType<ControlTabGroupSpec>(read.Items[1]).Items[0]);
		var button = Assert.IsType<iLogicRuleControlSpec>(page.Items[1]);
		Assert.Equal("Update", button.RuleName);
		Assert.Equal(new Size(3, 2), button.Image.Bitmap.Size);
		Assert.IsType<FormButtonControlSpec>(read.Items[2]);
		// The TextPropertyControlSpec added last makes HasPropertyControls true after loading.
		Assert.True(read.HasPropertyControls);
	}

	[Fact]
	public void U1_RenameParameterAndRuleAcrossTheForm()
	{
		FormSpecification form = SampleForm();
		// Renaming a parameter also renames a control label that starts with it: "Length label"
		// becomes "Width label". A name that matches nothing returns false.
		Assert.True(form.RenameParameter("Length", "Width"));
		Assert.False(form.RenameParameter("Missing", "X"));
		var numeric = (NumericParameterControlSpec)((ControlGroupSpec)form.Items[0]).Items[0];
		Assert.Equal("Width", numeric.ParameterName);
		Assert.Equal("Width label", numeric.Name);

		// The rule button's label follows the rule name in the same way: "Run Update" becomes "Run
		// Rebuild".
		Assert.True(form.RenameRule("Update", "Rebuild"));
		var button = (iLogicRuleControlSpec)((ControlGroupSpec)((ControlTabGroupSpec)form.Items[1]).Items[0]).Items[1];
		Assert.Equal("Rebuild", button.RuleName);
		Assert.Equal("Run Rebuild", button.Name);
	}

	[Fact]
	public void U1_ButtonQueriesAndRemove()
	{
		FormSpecification form = SampleForm();
		var page = (ControlGroupSpec)((ControlTabGroupSpec)form.Items[1]).Items[0];
		var button = (iLogicRuleControlSpec)page.Items[1];
		// With the button's default behavior the form counts as changing the model immediately;
		// switching to ApplyValuesAndRunRule turns that off and HasRuleButtonWithApply on.
		Assert.True(form.ChangesModelImmediately);
		button.RuleButtonBehavior = RuleButtonBehavior.ApplyValuesAndRunRule;
		Assert.True(form.HasRuleButtonWithApply);
		Assert.False(form.ChangesModelImmediately);

		var names = new List<string>();
		// Only form button names are collected, so the result is just "Other form".
		form.GetFormButtonNames(null, names);
		Assert.Equal(new[] { "Other form" }, names);

		// Remove finds the button nested inside the tab page; removing it again returns false
		// because it is already gone.
		Assert.True(form.Remove(button));
		Assert.False(form.HasRuleButtonWithApply);
		Assert.False(form.Remove(button));
		Assert.Equal(FormPredefinedButtonsEnum.None, new FormSpecification(FormSpecification.LauncherUiName).PredefinedButtons);
	}

	/// <summary>
	/// Subclass that exposes the protected AnyListChanged to the test.
	/// </summary>
	private class State : FormStatePersist
	{
		public bool Changed(FormStatePersist original) { return AnyListChanged(original); }
	}

	[Fact]
	public void U2_FormStateRoundTripAndListChanges()
	{
		var state = new State
		{
			Size = new Size(400, 300),
			Location = new Point(10, 20),
			DipToPixelConversionFactors = new DipToPixelConversion(new[] { 1.5, 1.25 }),
			SplitterLocations = new List<SplitterLocation> { new SplitterLocation { Name = "s", Location = new Point(5, 6) } },
			GroupExpansionStateList = new List<GroupExpansionState> { new GroupExpansionState { Name = "Main", Expanded = true } },
			TabGroupSelectedPageList = new List<TabGroupSelectedPage> { new TabGroupSelectedPage { Name = "Tabs", SelectedIndex = 1 } },
		};
		// plain shares its list objects with state, so the saved copy starts out matching state
		// while read gets separate lists that can be changed alone.
		var plain = new FormStatePersist
		{
			Size = state.Size, Location = state.Location, DipToPixelConversionFactors = state.DipToPixelConversionFactors,
			SplitterLocations = state.SplitterLocations, GroupExpansionStateList = state.GroupExpansionStateList,
			TabGroupSelectedPageList = state.TabGroupSelectedPageList,
		};
		string file = Path.Combine(NewFolder(), "state.xml");
		plain.SaveToFile(file);
		FormStatePersist read = FormStatePersist.RestoreFromFile(file);
		Assert.Equal(new Size(400, 300), read.Size);
		Assert.Equal(new[] { 1.5, 1.25 }, read.DipToPixelConversionFactors.GetFactors());
		Assert.False(state.Changed(read));

		// A changed selected index counts as a list change, and so does a list set to null.
		read.TabGroupSelectedPageList[0].SelectedIndex = 0;
		Assert.True(state.Changed(read));
		read.TabGroupSelectedPageList = null;
		Assert.True(state.Changed(read));
		Assert.False(state.Changed(FormStatePersist.RestoreFromByteArray(plain.SaveToByteArray())));
		// Two arbitrary bytes restore to a state that reports IsValid false rather than throwing.
		Assert.False(FormStatePersist.RestoreFromByteArray(new byte[] { 1, 2 }).IsValid);
	}

	[Fact]
	public void U3_UnitsSizesAndValues()
	{
		// The first argument acts as the EM size and the second as the DIP factor: 2.5 EMs times
		// 13 is 32.5, which comes out as 32, and 2.5 DIPs times 2 is 5.
		Assert.Equal(32, new DimensionWithUnits(2.5, UiDimensionUnits.EMs).ValueInPixels(13, 2));
		Assert.Equal(5, new DimensionWithUnits(2.5, UiDimensionUnits.DIPs).ValueInPixels(13, 2));
		// Going back, 6 pixels divided by the factor 1.5 gives 4 DIPs.
		Assert.Equal(4.0, new DimensionWithUnits(1, UiDimensionUnits.DIPs).PixelValueInUnits(6, 13, 1.5));

		var constraints = new SizeConstraints();
		Assert.True(constraints.IsEmpty);
		// Setting any one dimension makes the constraints non-empty and reports the unit it uses.
		constraints.MaximumSize.Height = new DimensionWithUnits(3, UiDimensionUnits.EMs);
		Assert.False(constraints.IsEmpty);
		Assert.True(constraints.ContainsUnits(UiDimensionUnits.EMs));

		// A boolean control does not use height constraints, while a parameter edited with a track
		// bar does.
		Assert.False(new BooleanParameterControlSpec().SizeConstraintsUseHeight);
		Assert.True(new SimpleParameterControlSpec { EditControlType = ControlType.TrackBar }.SizeConstraintsUseHeight);
		Assert.Equal(Color.Red.ToArgb(), new ColorDescription { ColorName = "#FF0000" }.Color.ToArgb());
		// An empty byte array gives a null Bitmap.
		Assert.Null(new BitmapSerializable { BitmapByteArray = new byte[0] }.Bitmap);
	}

	[Fact]
	public void U4_NameChangesAppliedToStoredForms()
	{
		// Chained renames collapse: Sizes to Dims to Measures maps Measures back to Sizes, while
		// Back to Forth to Back cancels out and leaves no entry for Back.
		var changes = new NameChangeCollection();
		changes.AddNameChange(new NameChange("Sizes", "Dims"));
		changes.AddNameChange(new NameChange("Dims", "Measures"));
		changes.AddNameChange(new NameChange("Absent", "Gone"));
		changes.AddNameChange(new NameChange("Back", "Forth"));
		changes.AddNameChange(new NameChange("Forth", "Back"));
		Assert.Equal("Sizes", changes.GetOriginalName("Measures"));
		Assert.False(changes.NameMap.ContainsKey("Back"));

		var storage = new UiStorage(NewFolder());
		storage.Save(SampleForm());
		// The stored "Sizes" form ends up as "Measures" with its name updated, and "Absent" has no
		// stored form, so no "Gone" form is created.
		changes.ChangeFormNames(storage);
		Assert.False(storage.FormSpecificationExists("Sizes"));
		Assert.Equal("Measures", storage.Load("Measures").Name);
		Assert.False(storage.FormSpecificationExists("Gone"));
	}
}
