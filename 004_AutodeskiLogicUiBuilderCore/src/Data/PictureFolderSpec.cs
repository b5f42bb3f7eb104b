namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Class that represents a collection of pictures for a form.
	///
	/// This class extends UiElementContainerSpec, although it does not add any
	/// properties of its own, because it is not a control that can be added to
	/// lists of controls.
	/// </summary>
	public class PictureFolderSpec : UiElementContainerSpec
	{
		// Folders of pictures
	}
}
