/*
 * Holds a length with its unit and converts it to and from pixels, scaling by the em size for EMs
 * and by the DIP factor for every other unit.
 */
namespace Autodesk.iLogic.UiBuilderCore.Data
{
	public class DimensionWithUnits
	{
		public double Value { get; set; }
		public UiDimensionUnits Units { get; set; }
		public DimensionWithUnits() { }
		public DimensionWithUnits(double value, UiDimensionUnits units)
		{
			Value = value;
			Units = units;
		}
		public DimensionWithUnits(DimensionWithUnits source)
		{
			Value = source.Value;
			Units = source.Units;
		}

		public int ValueInPixels(double emValue, double dipToPixels)
		{
			double valueInPixels;
			switch (Units)
			{
				case UiDimensionUnits.EMs:
					valueInPixels = Value * emValue;
					break;
				default:
					valueInPixels = Value * dipToPixels;
					break;
			}

			// The cast drops the fraction: 1.7 with a factor of 1.5 gives 2.55, returned as 2.
			return (int)valueInPixels;
		}

		public double PixelValueInUnits(int pixels, double emValue, double dipToPixels)
		{
			switch (Units)
			{
				case UiDimensionUnits.EMs:
					return pixels / emValue;
				default:
					return pixels / dipToPixels;
			}
		}
	}
}
