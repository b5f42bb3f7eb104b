using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Description of a font to be used on an iLogic user interface.
	/// </summary>
	public class FontDescription
	{
		/// <summary>
		/// Name of the font family, like "Segoe UI"
		/// </summary>
		public string FamilyName { get; set; }

		/// <summary>
		/// Size of the font in device-independent pixels (1/96th of an inch)
		/// </summary>
		public float Size { get; set; }

		/// <summary>
		/// Whether the font is bold or not
		/// </summary>
		public bool Bold { get; set; }

		/// <summary>
		/// Whether the font is italic or not
		/// </summary>
		public bool Italic { get; set; }

		/// <summary>
		/// Returns true if the font family name is empty (which is the default).
		/// </summary>
		[XmlIgnore]
		public bool IsDefault { get { return string.IsNullOrEmpty(FamilyName); } }
	}
}
