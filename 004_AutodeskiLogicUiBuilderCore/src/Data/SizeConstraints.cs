/*
 * Pairs a minimum and a maximum size; it is empty only when both are empty, and it uses a unit if
 * any of its four dimensions does.
 */
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	public class SizeConstraints
	{
		public SizeWithUnits MinimumSize;
		public SizeWithUnits MaximumSize;

		public SizeConstraints()
		{
			MinimumSize = new SizeWithUnits();
			MaximumSize = new SizeWithUnits();
		}

		[XmlIgnore]
		public bool IsEmpty
		{
			get
			{
				return MinimumSize.IsEmpty && MaximumSize.IsEmpty;
			}
		}

		public bool ContainsUnits(UiDimensionUnits units)
		{
			return MinimumSize.ContainsUnits(units) || MaximumSize.ContainsUnits(units);
		}
	}
}
