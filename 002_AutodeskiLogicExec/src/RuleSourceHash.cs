/*
 * Builds a SHA1-based cache key from referenced DLL names, resource file names and source texts,
 * so a change in any of them gives a different key. Each entry is written as a "** header" line
 * followed by its value line, in the fixed order DLL, Resource, Source.
 */
using System.Collections.Generic;
using System.Text;
using System.Linq;
using Autodesk.iLogic.Common.Utility;

namespace Autodesk.iLogic.Exec
{
    internal class RuleSourceHash
    {
        // The cache name depends on the dll names and their contents.
        internal static string Calculate(
            List<string> dllNames,
            List<string> resourceFileNames,
            string[] sourceStrings)
        {
            // This only sets the starting capacity; a wrong estimate changes speed, not the hash.
            StringBuilder sb = new StringBuilder(100
                // Add 1 for line terminator, 1 for ** at the beginning.
                + 2 * (dllNames.Count + resourceFileNames.Count + sourceStrings.Length)
                + dllNames.Sum(s => s.Length)
                + resourceFileNames.Sum(s => s.Length)
                + sourceStrings.Sum(s => s.Length));

            AppendStringList(sb, "DLL", dllNames);
            AppendStringList(sb, "Resource", resourceFileNames);
            AppendStringList(sb, "Source", sourceStrings);

            return SHA1HashFunction.CalculateHash(sb.ToString());
        }

        private static void AppendStringList(StringBuilder sb, string header, IEnumerable<string> strings)
        {
            foreach (string s in strings)
            {
                // The header keeps the same text in different lists apart, for example DLL "a"
                // versus source "a"; the order of entries within a list also changes the key.
                sb.AppendLine("** " + header);
                sb.AppendLine(s);
            }
        }
    }
}
