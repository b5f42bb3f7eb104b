using System.Drawing;
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Class that represents a dynamic customer picture that can be added a custom form or a default form.
	/// </summary>
	public class PictureControlSpec : ControlSpec
	{
		public BitmapSerializable Image { get; set; }

		public PictureControlSpec()
		{
			this.Image = new BitmapSerializable();
		}

		public string PictureParameterName { get; set; }

		public bool LabelVisible { get; set; }

		#region Implementation of IControlSpec

		/// <summary>
		/// The name match is exact and case-sensitive.
		/// </summary>
		public override bool DependsOnParameter(string parameterName)
		{
			return string.IsNullOrEmpty(parameterName) || parameterName == PictureParameterName;
		}

		public override bool RenameParameter(string oldName, string newName)
		{
			bool ret = base.RenameParameter(oldName, newName);
			if (oldName != PictureParameterName)
				return ret;

			// Name is left unchanged here, unlike in the parameter and rule controls.
			PictureParameterName = newName;
			return true;
		}

		public override string InventorObjectDisplayName { get { return PictureParameterName; } }

		#endregion
	}
}
