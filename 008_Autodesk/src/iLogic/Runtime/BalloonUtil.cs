using System.Collections.Generic;
using iLogic;
using Inventor;
namespace Autodesk.iLogic.Runtime
{
	internal class BalloonUtil
	{
		private BalloonUtil()
		{
		}

		/// <summary>
		/// Returns the component occurrence that is linked (along with solid entity) to the passed in curve.
		/// </summary>
		/// <param name="curve">The curve of which the linked component otherwise null</param>
		public static ComponentOccurrence GetCurveComponent(DrawingCurve curve)
		{
			// Curves with no model geometry, such as sketched ones, have no component.
			if (curve.ModelGeometry == null)
			{
				return null;
			}

			// Read by reflection so that model geometry of any type that has a
			// ContainingOccurrence property works; any other type yields null.
			return CadObjectUtil.GetPropertyValue(curve.ModelGeometry, "ContainingOccurrence") as ComponentOccurrence;
		}

		/// <summary>
		/// Gets the component definitions that are related to the parts list row that the specified balloon references.
		/// </summary>
		/// <param name="balloon">The balloon to analyze.</param>
		/// <returns>A list of the component definitions, otherwise null if there is an error or a custom part.</returns>
		public static List<ComponentDefinition> GetComponentDefinitions(Balloon balloon)
		{
			// Return null if not connected to a component.
			if (!balloon.Attached)
			{
				return null;
			}

			List<ComponentDefinition> compDefs = new List<ComponentDefinition>();
			try
			{
				foreach (BalloonValueSet valueSet in balloon.BalloonValueSets)
				{
					DrawingBOMRow row = valueSet.ReferencedRow;
					// Custom rows are skipped, so an attached balloon can still give an empty
					// list.
					if (row.Custom)
					{
						// Skip this row. It doesn't represent a component.
						continue;
					}
					foreach (ComponentDefinition compDef in row.BOMRow.ComponentDefinitions)
					{
						compDefs.Add(compDef);
					}
				}
			}
			catch {
				// Any failure discards the rows collected so far and returns null instead of a
				// partial list.
				return null;
			}
			return compDefs;
		}
	}
}
