namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>Where a label stands relative to its control or contents.</summary>
	public enum ElementLocations
	{
		Left,
		Top
	}

	/// <summary>Units of a form dimension: multiples of the font's em, or device-independent pixels.</summary>
	public enum UiDimensionUnits
	{
		EMs,
		DIPs
	}

	/// <summary>The predefined buttons at the bottom of a form.</summary>
	public enum FormPredefinedButtonsEnum
	{
		None,
		Done,
		OkCancel,
		OkCancelApply
	}

	/// <summary>What a rule button does besides running its rule.</summary>
	public enum RuleButtonBehavior
	{
		RunRule,
		ApplyValuesAndRunRule,
		ApplyValuesCloseAndRunRule,
		CloseAndRunRule
	}

	/// <summary>The edit control of a parameter: the first four are sized by width, the others by height.</summary>
	public enum ControlType
	{
		TextBox,
		ComboBox,
		TrueOrFalse,
		CheckBox,
		MultiLineTextBox,
		ListBox,
		RadioGroup,
		TrackBar
	}
}
