/*
 * Loads assemblies the runtime cannot find from one directory for as long as the object lives. The
 * constructor checks that the directory exists and subscribes to AppDomain.AssemblyResolve, and
 * Dispose unsubscribes.
 */
using System;
using System.Reflection;
using System.IO;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer
{
    /// <summary>
    /// BIMResolver resolves assemblies from the specified directory.
    /// </summary>
    class BIMResolver : IDisposable
    {
        private string m_bimDir;
        public BIMResolver(string bimDir)
        {
            if (!System.IO.Directory.Exists(bimDir))
            {
                throw new ArgumentException(
                    string.Format("The specified directory {0} doesn't exist.", bimDir));
            }
            m_bimDir = bimDir;
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(currentDomain_AssemblyResolve);
        }

        public void Dispose()
        {
            // A new delegate still removes the one added earlier, because delegates compare equal
            // by target and method.
            AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(currentDomain_AssemblyResolve);
        }

        private Assembly currentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            string assemblyName = args.Name;
            // Only the simple name before the first comma is kept, e.g. "RevitAPI, Version=...,
            // Culture=neutral" becomes "RevitAPI.dll".
            if (assemblyName.Contains(","))
            {
                assemblyName = assemblyName.Substring(0, args.Name.IndexOf(",")) + ".dll";
            }
            else
            {
                assemblyName += ".dll";
            }

            string assemblynameWithPath = Path.Combine(m_bimDir, assemblyName);
            if (!File.Exists(assemblynameWithPath))
            {
                // Null tells the runtime that this handler cannot supply the assembly, so the load
                // fails normally or another handler answers.
                return null;
            }
            else
            {
                Assembly assembly = Assembly.LoadFrom(assemblynameWithPath);
                if (assembly == null)
                {
                    throw new FileLoadException(string.Format("Failed to load {0} from {1}.", assemblyName, m_bimDir));
                }
                return assembly;
            }
        }
    }
}
