namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// A column of controls on a form, which means that the controls should
	/// be added from top-to-bottom, filling in one column instead of creating
	/// horizontally ordered groups.
	/// </summary>
	public class ControlColumnSpec : UiElementContainerSpec
	{
	}
}
