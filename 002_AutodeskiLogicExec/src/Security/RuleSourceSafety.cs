/*
 * Scans rule source text line by line for the token NewLateBinding, ignoring case. It returns that
 * token for the first line containing it, or null when no line does.
 */
using System;

namespace Autodesk.iLogic.Exec.Security
{
    class RuleSourceSafety
    {
        internal static string FindUnsafeType(string[] code)
        {
            foreach (string line in code)
            {
                var msg = FindUnsafeType(line);
                if (msg != null) return msg;
            }
            return null;
        }

        private static string FindUnsafeType(string code)
        {
            const string latebinding = @"NewLateBinding";
            // This is a plain substring search, so a match inside a comment, a string or a longer
            // identifier counts too.
            if (code.IndexOf(latebinding, StringComparison.OrdinalIgnoreCase) >= 0)
            {
                return latebinding;
            }
            return null;
        }
    }
}
