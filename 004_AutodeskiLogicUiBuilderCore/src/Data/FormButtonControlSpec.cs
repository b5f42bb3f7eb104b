namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Class that represents a button that is added to a form or custom form.
	/// It can be customized and customization is persisted from run time to run
	/// time.  This class will not have attachments; instead, form buttons should
	/// have link to particular files only which is specified in UI spec through
	/// designer.
	/// </summary>
	public class FormButtonControlSpec : ButtonControlSpec
	{

	}
}
