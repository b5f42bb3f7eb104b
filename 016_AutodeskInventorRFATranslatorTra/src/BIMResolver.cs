using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer
{
    /// <summary>
    /// An on-demand assembly loader. Once constructed it will begin attempting to
    /// resolve unresolvable assemblies by looking for an appropriately named DLL file 
    /// in the specified directory. The resolver will remain active until disposed.
    /// </summary>
    class BIMResolver : IDisposable
    {
        private string m_bimDir;

        public BIMResolver(string bimDir)
        {
            if (!Directory.Exists(bimDir))
            {
                throw new ArgumentException(String.Format("The specified directory {0} doesn't exist.", bimDir));
            }
            m_bimDir = bimDir;
            // The handler stays registered until Dispose is called, so the resolver must outlive
            // every load that needs the directory.
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(currentDomain_AssemblyResolve);
        }

        public void Dispose()
        {
            // A new delegate over the same instance method compares equal to the one added, so
            // this removes the registration made in the constructor.
            AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(currentDomain_AssemblyResolve);
        }

        private Assembly currentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            string name = args.Name;
            if (name.Contains(","))
            {
                name = args.Name.Substring(0, args.Name.IndexOf(",")) + ".dll";
            }
            else
            {
                name = name + ".dll";
            }

            string path = Path.Combine(m_bimDir, name);
            if (!File.Exists(path))
            {
                // Returning null lets other resolvers or the default failure path handle
                // assemblies that are not in the directory.
                return null;
            }
            Assembly assembly = Assembly.LoadFrom(path);
            if (null == assembly)
            {
                throw new FileLoadException(String.Format("Failed to load {0} from {1}.", name, m_bimDir));
            }
            return assembly;
        }
    }
}
