/*
 * Reports whether any chunk of code text refers to VB's My.User, My.Computer, My.WebServices,
 * My.Settings or My.Resources. The scan works on plain text, so matches inside comments or string
 * literals also count.
 */
using System;

namespace Autodesk.iLogic.Exec
{
    class MyNamespaceFinder
    {
        internal static bool UsesMy(string[] code)
        {
            foreach (string chunk in code)
            {
                if (UsesMy(chunk))
                {
                    return true;
                }
            }
            return false;
        }

        private static bool UsesMy(string code)
        {
            int i = code.IndexOf("My.", StringComparison.OrdinalIgnoreCase);
            while (i != -1)
            {
                bool ok = true;
                // A letter or digit just before "My." rejects it, as in "xMy.User"; an underscore
                // or a dot does not.
                if (i > 0 && Char.IsLetterOrDigit(code[i - 1]))
                {
                    ok = false;
                }
                int start = i + "My.".Length;
                if (ok)
                {
                    // This is a case-insensitive prefix test, so "my.computer" and "My.Username"
                    // both match.
                    if (string.Compare(code, start, "User", 0, "User".Length, StringComparison.OrdinalIgnoreCase) == 0 ||
                        string.Compare(code, start, "Computer", 0, "Computer".Length, StringComparison.OrdinalIgnoreCase) == 0 ||
                        string.Compare(code, start, "WebServices", 0, "WebServices".Length, StringComparison.OrdinalIgnoreCase) == 0 ||
                        string.Compare(code, start, "Settings", 0, "Settings".Length, StringComparison.OrdinalIgnoreCase) == 0 ||
                        string.Compare(code, start, "Resources", 0, "Resources".Length, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        return true;
                    }
                }

                // The search resumes just after this "My." so every occurrence is checked once.
                i = code.IndexOf("My.", start, StringComparison.OrdinalIgnoreCase);
            }
            return false;
        }
    }
}
