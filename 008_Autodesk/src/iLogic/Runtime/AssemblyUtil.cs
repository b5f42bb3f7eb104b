using Inventor;

namespace Autodesk.iLogic.Runtime
{
	/// <summary>
	/// A utility class that contains methods to search component occurrences in an assembly.
	/// </summary>
	internal static class AssemblyUtil
	{
		/// <summary>
		/// Searches the assembly document for the occurrence by name. The search includes
		/// nested sub assemblies within the assemblies.
		/// </summary>
		/// <param name="assemDoc">Assembly document to search within.</param>
		/// <param name="name">Name of the component occurrence or sub assembly occurrence.</param>
		/// <returns>The occurrence by name, otherwise returns NULL.</returns>
		public static ComponentOccurrence FindOccurrence(AssemblyDocument assemDoc, string name)
		{
			AssemblyComponentDefinition assemCompDef = assemDoc.ComponentDefinition;

			// Search top-level occurrences.
			foreach (ComponentOccurrence compOcc in assemCompDef.Occurrences)
			{
				// Names are compared ordinally and ignoring case.
				if (System.String.Equals(compOcc.Name, name, System.StringComparison.OrdinalIgnoreCase))
				{
					return compOcc;
				}
			}

			// Search deep into sub assemblies.
			foreach (ComponentOccurrence topOcc in assemCompDef.Occurrences)
			{
				ComponentOccurrence retOcc = FindComponentOccurrenceB(topOcc, name);
				if (retOcc != null)
				{
					return retOcc;
				}
			}

			return null;
		}

		/// <summary>
		/// Searches deep into a component occurrence and subcomponents. The component file (maybe deeply nested) _
		/// or sub assembly name must match the 'compoName'. Otherwise, Null/Nothing/nullptr is returned.
		/// </summary>
		/// <param name="compOcc">Component Occurrence to search.</param>
		/// <param name="compoName">Name to look for.</param>
		/// <returns>If the compoName is found, returns the other wise NULL.</returns>
		private static ComponentOccurrence FindComponentOccurrenceB(ComponentOccurrence compOcc, string compoName)
		{
			if (System.String.Equals(compOcc.Name, compoName, System.StringComparison.OrdinalIgnoreCase))
			{
				return compOcc;
			}

			ComponentOccurrence ret = null;
			try
            {
                // Suppressed occurrences are not searched below, although their own name is still
                // matched above.
                if (compOcc.Suppressed)
                {
                    return null;
                }

                if (compOcc.SubOccurrences != null)
                {
                    // For a part occurrence the cast yields null and the loop throws; the catch
                    // below turns that, and any other failure, into "not found" for this branch.
                    foreach (ComponentOccurrence subOccurrence in (compOcc.Definition as AssemblyComponentDefinition).Occurrences)
                    {
                        ret = FindComponentOccurrenceB(subOccurrence, compoName);
                        if (ret != null)
                        {
                            return ret;
                        }
                    }
                }
			}
			catch{}
			return null;
		}
	}
}
