/*
 * Holds the minimum, maximum and step for a slider, which default to 1 through 10 in steps of 1.
 */
using System.Globalization;
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	public class TrackBarProperties
	{
		public double MinimumValue { get; set; }
		public double MaximumValue { get; set; }
		public double ValueIncrement { get; set; }
		public TrackBarProperties()
		{
			MinimumValue = 1;
			MaximumValue = 10;
			ValueIncrement = 1;
		}

		public override string ToString()
		{
			// Uses the current culture, so 1.5 may print as 1,5.
			return string.Format(CultureInfo.CurrentCulture, "{0}; {1}; {2}", MinimumValue, MaximumValue, ValueIncrement);
		}
	}
}
