using Mono.Cecil;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;

namespace Autodesk.iLogic.Exec.Security
{
    /// <summary>
    /// Holds the assembly names rules may reference. Names with no entry, or an entry still null,
    /// are rejected.
    /// </summary>
    internal class AllowedAssemblyReferences
    {
        private static Dictionary<string, AssemblyName> assemblyNames = new Dictionary<string, AssemblyName>();

        // Should be called before running iLogic rules, so it will initialize these assembly
        // names before checking any assemblies for compliance.
        internal static void Initialize(ReferenceFilterTree filterTree)
        {
            // map names to null, and set the number of non-null members needed to be finished
            foreach (AssemblyFilter filter in filterTree.AssemblyFilters)
            {
                // Every assembly in the filters starts as null, meaning it is not yet allowed.
                assemblyNames[filter.AssemblyName] = null;
            }

            int totalAllowedNames = assemblyNames.Count;
            int numberAssignedDirectlyOrViaChildren = 0;

            foreach (Assembly loadedAssembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                AssemblyName assemblyName = loadedAssembly.GetName();
                // The allowed identities are taken from what these assemblies reference, and only
                // when they are not signed.
                if (assemblyName.Name == "Autodesk.iLogic.Core" || assemblyName.Name == "Autodesk.iLogic.UiBuilderCore")
                {
                    byte[] publicKey = assemblyName.GetPublicKey();

                    // If the assembly is not signed, take the allowed names from its references.
                    if (publicKey == null || publicKey.Length == 0)
                    {
                        // Assemblies that are allowed to be legally referenced ONLY by the rules.
                        // For example System and Microsoft.VisualBasic.
                        AssemblyName[] referencedAssemblies = loadedAssembly.GetReferencedAssemblies();

                        foreach (AssemblyName referencedAssemblyName in referencedAssemblies)
                        {
                            AssemblyName dictionaryAssemblyName;
                            // Only names listed in the filters are filled, and only once; the
                            // first match wins.
                            if (assemblyNames.TryGetValue(referencedAssemblyName.Name, out dictionaryAssemblyName)
                                        && dictionaryAssemblyName == null)
                            {
                                assemblyNames[referencedAssemblyName.Name] = referencedAssemblyName;
                                numberAssignedDirectlyOrViaChildren++;

                                if (numberAssignedDirectlyOrViaChildren == totalAllowedNames)
                                    break;
                            }
                        }

                        if (numberAssignedDirectlyOrViaChildren == totalAllowedNames)
                            break;
                    }
                }
                else if (assemblyName.Name == "System.Web" && assemblyNames.ContainsKey(assemblyName.Name) && assemblyNames[assemblyName.Name] == null &&
                    ArraysEqual(assemblyName.GetPublicKeyToken(),
                                new byte[] { 0xb0, 0x3f, 0x5f, 0x7f, 0x11, 0xd5, 0x0a, 0x3a }) &&
                     assemblyName.Version.Major >= 4)
                {
                    assemblyNames[assemblyName.Name] = assemblyName;
                    numberAssignedDirectlyOrViaChildren++;

                    if (numberAssignedDirectlyOrViaChildren == totalAllowedNames)
                        break;
                }
            }

            // A name left as null stays rejected, because IsAllowed treats null as not allowed.
            if (numberAssignedDirectlyOrViaChildren < totalAllowedNames)
            {
                Trace.WriteLine("Warning: didn't find all referenced assemblies");
            }
        }

        internal static bool IsAllowed(AssemblyNameReference assemNameRef)
        {
            bool allowed = true;
            AssemblyName testAssemName;
            if (!assemblyNames.TryGetValue(assemNameRef.Name, out testAssemName) || testAssemName == null)
            {
                allowed = false;
            }
            else
            {
                // Both tokens must match, including when both are absent.
                if (!ArraysEqual(assemNameRef.PublicKeyToken, testAssemName.GetPublicKeyToken()))
                {
                    allowed = false;
                }
                else
                {
                    // Version 1 is not the same as Version 1.0.0.0, but the version must be at least as high as specified.
                    if (assemNameRef.Version < testAssemName.Version)
                        allowed = false;
                }
            }
            return allowed;
        }

        /// <summary>
        /// Equal, including nulls.
        /// </summary>
        private static bool ArraysEqual<T>(T[] a, T[] b)
        {
            if (a == null && b == null)
                return true;
            if (a == null || b == null)
                return false;
            return Enumerable.SequenceEqual(a, b);
        }
    }
}
