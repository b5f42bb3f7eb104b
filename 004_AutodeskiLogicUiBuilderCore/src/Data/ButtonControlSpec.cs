namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Base class that is only suitable for deriving from, not as a base instance. Defines methods
	/// and properties for a class that represents an iLogic rule button. Anyone
	/// wishing to use an existing button base class should use iLogicRuleControlSpec,
	/// iLogicExternalRuleControlSpec, or FormButtonControlSpec.
	/// </summary>
	public abstract class ButtonControlSpec : ControlSpec
	{
		public BitmapSerializable Image { get; set; }

		public bool TextVisible { get; set; }

		protected ButtonControlSpec()
		{
			// Image is never null after construction, so callers can read Image.Bitmap without a
			// null check.
			this.Image = new BitmapSerializable();
			this.TextVisible = true;
		}
	}
}
