namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Base class that represents either a control group or a control
	/// tab group. Defines methods and properties shared by both types of group.
	/// Anyone wishing to use an existing control group should use
	/// ControlGroupSpec or ControlTabGroupSpec.
	/// </summary>
	public class ControlSpecGroupBase : UiElementContainerSpec
	{
		public BitmapSerializable CaptionImage { get; set; }

		public ControlSpecGroupBase()
		{
			// CaptionImage is never null after construction, but it holds no bitmap.
			this.CaptionImage = new BitmapSerializable();
		}
	}

	/// <summary>
	/// Class that represents a control tab group, which is a group of controls that
	/// lets a user choose which of several panels of controls to display.
	/// </summary>
	public class ControlTabGroupSpec : ControlSpecGroupBase
	{
	}

	/// <summary>
	/// Class that represents a group of controls that will be added to a custom form or
	/// a default form to a user interface.
	/// </summary>
	public class ControlGroupSpec : ControlSpecGroupBase
	{
		/// <summary>
		/// Specifies whether to show borders on this group.
		/// </summary>
		public bool BordersVisible { get; set; }

		public ControlGroupSpec() : base()
		{
			// New groups show borders by default; the default form setting ItemBordersVisible is
			// false.
			this.BordersVisible = true;
		}
	}
}
