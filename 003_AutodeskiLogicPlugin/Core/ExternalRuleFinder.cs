using System;
using System.Collections.Generic;
using System.IO;
using iLogic;

namespace Autodesk.iLogic.Core
{
    /// <summary>
    /// Finds an external rule file by the settings.
    /// </summary>
    public static class ExternalRuleFinder
    {
        public const string DefaultExtension = ".vb";

        /// <summary>
        /// A name without extension gets the default one. The name as given is tried first, then
        /// the listed external rule files by file name, then the current folder and the external
        /// rule folders. Null when none holds it.
        /// </summary>
        public static string Find(CommonSettings settings, string name)
        {
            if (!Path.HasExtension(name))
                name += settings != null && !string.IsNullOrEmpty(settings.ExternalRuleDefaultExtension)
                    ? settings.ExternalRuleDefaultExtension : DefaultExtension;
            if (File.Exists(name))
                return Path.GetFullPath(name);
            if (settings == null)
                return null;
            foreach (string listed in settings.ExternalRuleFilenames)
            {
                if (string.Equals(Path.GetFileName(listed), name, StringComparison.OrdinalIgnoreCase) && File.Exists(listed))
                    return listed;
            }
            List<string> dirs = new List<string> { settings.ExternalRuleCurrentDir };
            dirs.AddRange(settings.ExternalRuleDirs);
            foreach (string dir in dirs)
            {
                if (!string.IsNullOrEmpty(dir) && File.Exists(Path.Combine(dir, name)))
                    return Path.Combine(dir, name);
            }
            return null;
        }
    }
}
