using System;
using System.IO;
using System.Globalization;
using System.Collections.Generic;
using Autodesk.iLogic.Interfaces;

namespace Autodesk.iLogic.Exec
{
    /// <summary>
    /// Helpers that map compiler file names back to external rule files and rule names.
    /// </summary>
    public static class ExternalSources
    {
        public static string ReadSourceFile(string fileName)
        {
            string fileText = string.Empty;
            using (StreamReader sr = new StreamReader(fileName))
            {
                fileText = sr.ReadToEnd();
            }
            return fileText;
        }

        /// <summary>
        /// Get the name from the full text, after removing the prefix.
        /// </summary>
        public static bool ExtractName(string fullName, string prefix, ref string extractedName)
        {
            int codeNameStart = prefix.Length;
            // A name no longer than the prefix fails, so the extracted name is never empty.
            if( fullName.Length <= codeNameStart)
            {
                return false;
            }
            string realPrefix = fullName.Substring(0, codeNameStart);
            if( realPrefix != prefix)
            {
                return false;
            }
            extractedName = fullName.Substring(codeNameStart);
            return true;
        }

        /// <summary>
        /// External sources are represented by file names that carry a number
        /// before the final extension.
        /// </summary>
        /// <param name="fileName">
        /// Name of the compiled source file.
        /// </param>
        /// <returns>Zero if the file name has no number, 1 ... n if it does.</returns>
        public static int GetSourceFileNumber(string fileName)
        {
            // The number is the inner extension, for example "rule.3.vb" gives 3 and "rule.vb"
            // gives 0. A part that is not a number throws FormatException.
            string fileNumText = Path.GetExtension(Path.GetFileNameWithoutExtension(fileName));
            if (string.IsNullOrEmpty(fileNumText))
                return 0;
            if (fileNumText[0] == '.')
                fileNumText = fileNumText.Substring(1);
            return int.Parse(fileNumText, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Resolve the file number to a source name and type.
        /// </summary>
        /// <param name="fileNum">
        /// One-based number of the source file.
        /// </param>
        public static string GetSourceName(int fileNum, IList<string> externSourceFiles, IList<string> externRuleNames, ref RuleSourceType sourceType)
        {
            // Numbers first cover the external files, then the external rules. With 2 files and 3
            // rules, number 4 maps to the second rule. Out of range gives Main and an empty name.
            sourceType = RuleSourceType.Main;
            if (fileNum <= 0)
                return string.Empty;
            if (fileNum <= externSourceFiles.Count)
            {
                sourceType = RuleSourceType.ExternalFile;
                return externSourceFiles[fileNum - 1];
            }
            int numExternFiles = externSourceFiles.Count;
            if (fileNum >= 1 + numExternFiles && fileNum <= numExternFiles + externRuleNames.Count)
            {
                sourceType = RuleSourceType.VbExternal;

                // Index must be in range [1, NUMRULES].
                return externRuleNames[fileNum - 1 - numExternFiles];
            }
            return string.Empty;
        }
    }
}
