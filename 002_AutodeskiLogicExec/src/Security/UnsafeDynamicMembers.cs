/*
 * Keeps two case-insensitive tables that map member names to a dotted prefix. One lists properties
 * whose late-bound reads are forbidden; the other lists methods whose names must not reach a
 * late-bound call. The Contains methods test membership, and the full-name getters join prefix and
 * name for reporting.
 */
using System;
using System.Collections.Generic;

namespace Autodesk.iLogic.Exec.Security
{
    class UnsafeDynamicMembers
    {
        private const string InventorApplication = @"Inventor.Application";
        private const string InventorFileManager = @"Inventor.FileManager";

        /// <summary>
        /// Keys compare ignoring case, so "vbe" finds the VBE entry.
        /// </summary>
        Dictionary<string, string> propertyNamesDict = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        Dictionary<string, string> methodNamesDict = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        internal UnsafeDynamicMembers()
        {
            // The two tables share no key, even ignoring case, so a string is classed as a
            // property or a method without ambiguity. Indexer assignment means a repeated key
            // would overwrite rather than throw.
            propertyNamesDict["VBAProjects"] = InventorApplication;
            propertyNamesDict["VBE"] = InventorApplication;
            propertyNamesDict["Application"] = @"GoExcel";
            propertyNamesDict["ExcelWorkSheet"] = @"Inventor.iFeatureTable";
            propertyNamesDict["WorkSheet"] = @"Inventor.ParameterTable";
            propertyNamesDict["FileSystemObject"] = InventorFileManager;

            methodNamesDict["DeleteFile"] = InventorFileManager;
            methodNamesDict["MoveFile"] = InventorFileManager;
            methodNamesDict["Launch"] = @"ThisDoc";
            methodNamesDict["RunMacro"] = @"iLogicVb";
            methodNamesDict["StartExecutable"] = @"Inventor.CommandManager";
            methodNamesDict["GetInterfaceObject"] = InventorApplication;
            methodNamesDict["GetInterfaceObject32"] = InventorApplication;
        }

        internal bool ContainsProperty(string name)
        {
            return propertyNamesDict.ContainsKey(name);
        }

        internal bool ContainsMethod(string name)
        {
            return methodNamesDict.ContainsKey(name);
        }

        internal string GetMethodFullName(string name)
        {
            return GetFullName(methodNamesDict, name);
        }

        internal string GetPropertyFullName(string name)
        {
            return GetFullName(propertyNamesDict, name);
        }

        /// <summary>
        /// Returns prefix.name for a known key and the name unchanged otherwise. The caller's
        /// spelling is kept, so GetMethodFullName("launch") gives ThisDoc.launch.
        /// </summary>
        private static string GetFullName(Dictionary<string, string> dict, string name)
        {
            string prefix;

            if (dict.TryGetValue(name, out prefix))
            {
                return prefix + "." + name;
            }
            return name;
        }
    }
}
