using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Autodesk.iLogic.Common;

namespace Autodesk.iLogic.Exec
{
	/// <summary>
	/// Sets up the domain that rules run in and finds the DLL paths they need.
	/// </summary>
	public class OurDomainManager
	{
        // Keep the count of dlls loaded to prevent running out of memory.
        public const string DllCountPropertyName = "iLogicDllCount";

        /// <summary>
        /// This flag is set when we check whether assemblies should not be cached because the user might have added classes to them.
        /// </summary>
        public const string ADllIsRecentPropertyName = "ADllIsRecent";

        /// <summary>
        /// Set to the Addins/iLogic folder, when different from the Inventor Bin folder.
        /// </summary>
        public const string AddinPathPropertyName = "iLogicAddinPath";

        // Maps dll file name to full path.
        static Dictionary<string, string> DllRefs;

        /// <summary>
        /// Compared as a prefix, so "Autodesk.Inventor.Interop.dll" also matches.
        /// </summary>
        const string InventorInteropName = "Autodesk.Inventor.Interop";
        const string iLogicInterfacesName = "Autodesk.iLogic.Interfaces";

        static string m_referencedInventorInteropLocation = null;

        /// <summary>
        /// In this mode, the add-in folder is not searched and only assemblies
        /// in the Windows folder are accepted as references.
        /// </summary>
        internal static bool SafeLoadAssemblyMode { get; set; }

        readonly string m_domainName;
        AppDomain m_otherDomain;

        public OurDomainManager(string domainName)
        {
            this.m_domainName = domainName;
        }

        public AppDomain OtherDomain
        {
            get { return m_otherDomain; }
        }

        /// <summary>
        /// The current domain is always used, so the resolve handler is added on the first call
        /// only.
        /// </summary>
        public AppDomain GetOrCreateOtherDomain(string addinPath)
        {
            if (m_otherDomain != null)
                return m_otherDomain;

            // The current domain is used; no separate domain is created.
            m_otherDomain = AppDomain.CurrentDomain;

            SetAddinPath(addinPath);

            m_otherDomain.AssemblyResolve += OnAssemblyResolve;
            return m_otherDomain;
        }

        public void SetAddinPath(string addinPath)
        {
            if (m_otherDomain == null)
                return;
            // An empty path leaves any earlier add-in path in place.
            if (!string.IsNullOrEmpty(addinPath))
            {
                m_otherDomain.SetData(AddinPathPropertyName, addinPath);
            }
        }

        /// <summary>
        /// Keyed by file name without regard to case; a later path for the same file name replaces
        /// the earlier one.
        /// </summary>
        internal static void AddDllRef(string dllRef)
        {
            if (DllRefs == null)
                DllRefs = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            string fileName = Path.GetFileName(dllRef);
            DllRefs[fileName] = dllRef;
        }

        /// <summary>
        /// Nothing is unloaded, because the current domain is used.
        /// </summary>
        public void UnloadOtherDomain()
        {
        }

        internal static T GetData<T>(AppDomain appDomain, string name)
        {
            object o = appDomain.GetData(name);
            // A missing value gives the type's default, such as 0 for a count.
            if (o == null)
                return default(T);
            return (T)o;
        }

        public bool UnloadOtherDomainIfLarge(int maxAssemCount)
        {
            return false;
        }

        /// <summary>
        /// Registered DLL paths are tried first, then the add-in folder, and the add-in folder is
        /// never tried in safe mode.
        /// </summary>
        static Assembly OnAssemblyResolve(object sender, ResolveEventArgs args)
        {
            Assembly ret = null;
            AppDomain curDom = AppDomain.CurrentDomain;

            AssemblyName aname = new AssemblyName(args.Name);
            // The requested name is always treated as a DLL; its version and culture are ignored.
            string fileName = aname.Name + ".dll";

            // If we have a reference already, it should be there.
            string fullPath;
            if (DllRefs != null)
                if (DllRefs.TryGetValue(fileName, out fullPath))
                    if (File.Exists(fullPath))
                        ret = Assembly.LoadFrom(fullPath);

            // Otherwise look in the add-in folder, unless in safe load mode.
            if (ret == null && !SafeLoadAssemblyMode)
            {
                string[] addinNames = { AddinPathPropertyName };
                foreach (string addinName in addinNames)
                {
                    string addinPath = GetData<string>(curDom, addinName);
                    if (!string.IsNullOrEmpty(addinPath))
                    {
                        string addinFullPath = Path.Combine(addinPath, fileName);
                        if (File.Exists(addinFullPath))
                        {
                            ret = Assembly.LoadFrom(addinFullPath);
                        }
                    }
                    if (ret != null)
                        break;
                }
            }

            return ret;
        }

        /// <summary>
        /// Find the full path of the loaded Autodesk.Inventor.Interop.dll
        /// that Autodesk.iLogic.Interfaces references.
        /// </summary>
        static string ReferencedInventorInteropLocation
        {
            get
            {
                // Computed once. An empty string marks that the search already ran without a
                // match, so it is not run again.
                if (m_referencedInventorInteropLocation == null)
                {
                    m_referencedInventorInteropLocation = string.Empty;

                    List<Assembly> foundInventors = new List<Assembly>();
                    Assembly iLogicInterfaces = null;

                    foreach (Assembly an in AppDomain.CurrentDomain.GetAssemblies())
                    {
                        if (an.FullName.StartsWith(InventorInteropName, StringComparison.OrdinalIgnoreCase))
                        {
                            foundInventors.Add(an);
                        }
                        else if (an.FullName.StartsWith(iLogicInterfacesName, StringComparison.OrdinalIgnoreCase))
                        {
                            iLogicInterfaces = an;
                        }
                    }

                    if (iLogicInterfaces != null)
                    {
                        foreach (AssemblyName refsInteropAssem in iLogicInterfaces.GetReferencedAssemblies())
                        {
                            if (refsInteropAssem.FullName.StartsWith(InventorInteropName, StringComparison.OrdinalIgnoreCase))
                            {
                                // Is the referenced assembly loaded?
                                foreach (Assembly loadedInterop in foundInventors)
                                {
                                    // Only the exact version that the interfaces assembly
                                    // references is used, even when other interop versions are
                                    // loaded.
                                    if (loadedInterop.FullName == refsInteropAssem.FullName)
                                    {
                                        m_referencedInventorInteropLocation = loadedInterop.Location;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
                return m_referencedInventorInteropLocation;
            }
        }

        /// <summary>
        /// These dll locations are sent to the compiler.
        /// </summary>
        internal static string FullDllNameToLoad(string dllName)
        {
            Assembly testAssem;
            // An interop name resolves to the loaded copy and may be an empty string when that
            // copy is not found.
            if (dllName.StartsWith(InventorInteropName))
            {
                return ReferencedInventorInteropLocation;
            }
            else if (IsAssemblyFullName(dllName))
            {
                testAssem = FindLoadedAssemblyByFullName(dllName);
                if (testAssem != null)
                    return testAssem.Location;

                // Otherwise load it by its full name.
                testAssem = Assembly.Load(dllName);
                return testAssem.Location;
            }

            // Check whether this is a full path.
            if (dllName.Contains(":"))
            {
                return dllName;
            }

            // Is it loaded already?
            // For example, System or System.Core.
            testAssem = FindLoadedAssembly(System.IO.Path.GetFileNameWithoutExtension(dllName));
            if (testAssem != null)
                return testAssem.Location;

            // Let's look in the iLogic add-in folder.
            string addinPath;
            string testName = null;
            // In safe mode, the add-in folder is not searched.
            if (!SafeLoadAssemblyMode)
            {
                addinPath = GetData<string>(AppDomain.CurrentDomain, AddinPathPropertyName);
                if (!string.IsNullOrEmpty(addinPath))
                {
                    testName = Path.Combine(addinPath, dllName);
                    // Found files are checked for a recent write time, which can force the rule to
                    // compile again.
                    if (FileExists(testName, true))
                    {
                        return testName;
                    }
                }
            }

            // Default answer: the Inventor program folder.
            testName = Path.Combine(iLogicDirectories.InventorPath, dllName);
            if (FileExists(testName,true))
            {
                return testName;
            }

            // Otherwise return the original name.
            return dllName;
        }

        /// <summary>
        /// Is the assembly loaded, without regard to version?
        /// </summary>
        /// <param name="dllNameNoExt">
        /// For example, 'System'.  
        /// </param>
        /// <returns>
        /// The loaded assembly.
        /// </returns>
        public static Assembly FindLoadedAssembly(string dllNameNoExt)
        {
            // The comma keeps "System" from matching "System.Core".
            string dllCheck = dllNameNoExt + ",";
            foreach (Assembly loaded in AppDomain.CurrentDomain.GetAssemblies())
            {
                if (loaded.FullName.StartsWith(dllCheck, StringComparison.Ordinal))
                {
                    return loaded;
                }
            }
            return null;
        }

        /// <summary>
        /// Is this one of the assemblies that has already been loaded in this AppDomain?
        /// </summary>
        public static Assembly FindLoadedAssemblyByFullName(string fullName)
        {
            foreach (Assembly loaded in AppDomain.CurrentDomain.GetAssemblies())
            {
                // For example name = "System", loaded.FullName = "System, Version=3.5, CultureInfo..."
                if (loaded.FullName.StartsWith(fullName, StringComparison.Ordinal))
                {
                    return loaded;
                }
            }
            return null;
        }

        public static bool FileExists(string testName, bool doRecentCheck)
        {
            if (System.IO.File.Exists(testName))
            {
                if (doRecentCheck)
                {
                    // Set a flag if the file is recent.  That causes the rule to be recompiled.
                    // This is the case because a user could add a class to the assembly that would not 
                    // have been cached by his client.
                    try
                    {
                        DateTime dateCached = File.GetLastWriteTime(testName);
                        // A file written within the last 400 minutes, about 6.7 hours, counts as
                        // recent. The flag is only ever set here, never cleared.
                        if ((DateTime.Now - dateCached).TotalMinutes < 400)
                            AppDomain.CurrentDomain.SetData(ADllIsRecentPropertyName, true);
                    }
                    catch (System.IO.IOException) { }
                }
                return true;
            }
            return false;
        }

        public static bool IsAssemblyFullName(string name)
        {
            // Any one of the full name keys marks the name as a full assembly name instead of a
            // file name.
            return name.Contains("Version=") || name.Contains("Culture=") || name.Contains("PublicKeyToken=");
        }
    }
}
