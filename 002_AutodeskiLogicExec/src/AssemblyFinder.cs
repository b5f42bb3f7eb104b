/*
 * Sorts requested reference names into resolved file paths and rejected names. A name that is not
 * an assembly full name gets ".dll" unless it already ends in ".dll" or ".exe"; names without the
 * "Autodesk." or "System." prefix go through the caller's resolver unless safe load mode is on,
 * and relative results are then looked up through OurDomainManager.FullDllNameToLoad. In safe load
 * mode only paths inside the Windows folder, or the Inventor interop dll beside this assembly, are
 * kept; every other name goes to UnsafeDllNames.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace Autodesk.iLogic.Exec
{
    public class AssemblyFinder
    {
        public AssemblyFinder(IEnumerable<string> dllNames, 
            Func<string, string> filenameResolver)
        {
            foreach (string testName in dllNames)
            {
                string uniqueName = testName;
                string fileName = uniqueName;
                bool hasAssemblyFullName = OurDomainManager.IsAssemblyFullName(testName);
                if (!hasAssemblyFullName)
                {
                    if (!HasExeOrDllExtension(uniqueName))
                    {
                        uniqueName += DefaultAssemblyExtension;
                    }

                    fileName = uniqueName;

                    if (!uniqueName.StartsWith(AutodeskAssemblyPrefix, StringComparison.OrdinalIgnoreCase)
                        && !uniqueName.StartsWith(SystemAssemblyPrefix, StringComparison.OrdinalIgnoreCase)
                        && !OurDomainManager.SafeLoadAssemblyMode)
                    {
                        fileName = filenameResolver(uniqueName);
                    }
                }

                try
                {
                    // A relative result is looked up by uniqueName, not by the resolver's output,
                    // so the resolver only matters when it returns a rooted path.
                    if (!string.IsNullOrEmpty(fileName) && !Path.IsPathRooted(fileName))
                    {                       
                        fileName = OurDomainManager.FullDllNameToLoad(uniqueName);
                    }
                }
                catch (Exception)
                {
                    // In safe mode a failed lookup marks the name unsafe and carries on; the check
                    // below adds it again, but the set keeps one entry. Otherwise the exception
                    // leaves the constructor.
                    if (OurDomainManager.SafeLoadAssemblyMode)
                    {
                        unsafeDllNames.Add(testName);
                    }
                    else
                    throw;
                }                

                // The trailing separator keeps "C:\Windows" from also matching a sibling folder
                // such as "C:\WindowsApps".
                if (OurDomainManager.SafeLoadAssemblyMode &&
                    !fileName.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.Windows).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) &&
                    !IsDebugInventorDll(fileName)) {
                    unsafeDllNames.Add(testName);
                }
                else
                {
                    // Outside safe mode every name ends up here, including names that could not be
                    // resolved and come back unchanged.
                    foundDllNames.Add(fileName);
                }                
            }
        }

        public HashSet<string> FoundDllNames { get { return foundDllNames; } }
        public HashSet<string> UnsafeDllNames { get { return unsafeDllNames; } }

        /// <summary>
        /// Checks whether the provided file path has an extension equal
        /// to '.exe' or '.dll'.
        /// </summary>
        /// <param name="dllPath">Path to file.</param>
        /// <returns>True if extension is equal to '.exe' or '.dll', false otherwise.</returns>
        private static bool HasExeOrDllExtension(string dllPath)
        {
            // Path.GetExtension can throw on invalid path characters; that case counts as no
            // extension, so ".dll" gets appended.
            try
            {
                string extension = Path.GetExtension(dllPath);
                return string.Equals(extension, ExecutableAssemblyExtension, StringComparison.OrdinalIgnoreCase) ||
                    string.Equals(extension, DefaultAssemblyExtension, StringComparison.OrdinalIgnoreCase);
            }
            catch { return false; }
        }

        /// <summary>
        /// True only when the path ends with the interop dll name and its directory equals the
        /// executing assembly's directory, compared case-insensitively.
        /// </summary>
        private static bool IsDebugInventorDll(string dllPath)
        {
            if (dllPath.EndsWith(InventorDllName, StringComparison.OrdinalIgnoreCase))
            {
                string executingDir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                string testDir = Path.GetDirectoryName(dllPath);
                return string.Equals(executingDir, testDir, StringComparison.OrdinalIgnoreCase);
            }
            return false;
        }

        /// <summary>
        /// Case-insensitive sets, so "A.DLL" and "a.dll" count as one entry.
        /// </summary>
        private readonly HashSet<string> foundDllNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        private readonly HashSet<string> unsafeDllNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        private const string DefaultAssemblyExtension = ".dll";
        private const string ExecutableAssemblyExtension = ".exe";
        private const string InventorDllName = "Autodesk.Inventor.Interop.dll";
        private const string AutodeskAssemblyPrefix = "Autodesk.";
        private const string SystemAssemblyPrefix = "System.";
    }
}
