using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	public class SizeWithUnits
	{
		public SizeWithUnits()
		{
			Width = new DimensionWithUnits();
			Height = new DimensionWithUnits();
		}

		public DimensionWithUnits Width { get; set; }

		public DimensionWithUnits Height { get; set; }

		[XmlIgnore]
		public bool IsEmpty
		{
			get
			{
				// Zero or negative values count as unset, so a size is empty only when neither
				// dimension is positive.
				return (Width.Value <= 0) && (Height.Value <= 0);
			}
		}

		public bool ContainsUnits(UiDimensionUnits units)
		{
			return Width.Units == units || Height.Units == units;
		}
	}
}
