namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// A row of controls on a form, which means that the controls should
	/// be added from left to right, filling in one row instead of creating
	/// vertically ordered groups.
	/// </summary>
	public class ControlRowSpec : UiElementContainerSpec
	{
	}
}
