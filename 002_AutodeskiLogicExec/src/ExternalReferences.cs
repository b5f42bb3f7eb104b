namespace Autodesk.iLogic.Exec
{
    public class ExternalReferences
    {
        public ExternalReferences()
        {
        }

        /// <summary>
        /// These assemblies are referenced by all rules.  Therefore they are loaded
        /// before dependent iLogic rule assemblies.  If the dependent assemblies
        /// are loaded first, then they are missing functions.
        /// </summary>
        public static string[] ReferencedSystemDlls { get; } = new string[]
        {
            "System.dll",
            "System.Core.dll",
            "System.Windows.Forms.dll",
            "Microsoft.VisualBasic.dll",
        };
    }
}
