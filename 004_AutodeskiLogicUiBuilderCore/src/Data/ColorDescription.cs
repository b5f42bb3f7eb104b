/*
 * Keeps a color as its HTML string for XML; Color converts it both ways and reads as white when
 * the string is empty.
 */
using System.Drawing;
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	public class ColorDescription
	{
		public string ColorName { get; set; }
		[XmlIgnore]
		public Color Color
		{
			get { return string.IsNullOrEmpty(ColorName) ? Color.White : ColorTranslator.FromHtml(ColorName); }
			set { ColorName = ColorTranslator.ToHtml(value); }
		}
	}
}
