/*
 * Loads plug-in assemblies into the current application domain and drives them through reflection,
 * invoking methods found by name (InitAssembly, AttachEventHandlers, OnConnect and others) with no
 * target, so those methods must be static. Load refuses an assembly whose simple name was already
 * loaded from another path, loads it, fills static Application and Addin properties with running
 * host objects, attaches handlers and records the path in a shared static dictionary. Every later
 * call finds the assembly again by comparing its location case-insensitively with the given path,
 * so it only works after Load. Unload detaches handlers and clears the flag, and OnClose releases
 * host objects held in plug-in properties.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Security.Policy;
using System.Windows.Forms;

namespace AssemblyManager
{
	[Guid("CBA1F6D0-8A03-46E4-BB59-A76444F310E4")]
	[ComVisible(true)]
	public interface IAssemblyManager
	{
		void InitializeNewDomain(AppDomainSetup appDomainInfo);
		bool Load(string assemblyFilename, string friendlyName);
		void Unload(string assemblyFilename);
		bool IsValidManaged(string assemblyFilename);
		bool IsLoaded(string assemblyFilename);
		bool OnConnect(string domainName, int flags);
		bool OnDisConnect(string domainName, int flags);
		bool OnClose();
		void CallFunction(string assemblyFilename, string functionName);
		bool HasFunction(string assemblyFilename, string functionName);
	}

	[Guid("869899FB-13F0-479A-97C5-B2426704FA49")]
	[ComVisible(true)]
	public sealed class AssemblyManager : AppDomainManager, IAssemblyManager
	{
		/// <summary>
		/// Keyed by the exact path string given to Load, true while loaded and false after Unload;
		/// keys differing only in case are separate entries even though assembly lookup ignores
		/// case.
		/// </summary>
		private static Dictionary<string, bool> loadDict;

		public AssemblyManager()
		{
			AppDomain.CreateDomain("AssemblyManager");

			// Each construction replaces this static dictionary, losing earlier records.
			loadDict = new Dictionary<string, bool>();
		}

        public override void InitializeNewDomain(AppDomainSetup appDomainInfo)
        {
            InitializationFlags = AppDomainManagerInitializationOptions.RegisterWithHost;
        }

        public override AppDomain CreateDomain(string friendlyName, Evidence securityInfo, AppDomainSetup appDomainInfo)
        {
            return base.CreateDomain(friendlyName, securityInfo, appDomainInfo);
        }

        public bool Load(string assemblyFilename, string friendlyName)
		{
			// A missing file returns false with no message, unlike the failures below.
			if (!File.Exists(assemblyFilename)) return false;

			try
			{
				// Takes the text after the last backslash (or slash) and strips ".DLL" only as an
				// uppercase match after ToUpper, so "C:\x\Foo.dll" gives "FOO".
				string assemblyName = assemblyFilename.Substring(assemblyFilename.LastIndexOfAny(new[] { '\\', '/' }) + 1).ToUpper().Replace(".DLL", "");
				string uAssemblyFilename = assemblyFilename.ToUpper();
				foreach (var assembly in AppDomain.CurrentDomain.GetAssemblies())
				{
					// A dynamic assembly (as the runtime binder of "dynamic" makes) has no location.
					if (assembly.IsDynamic) continue;
					string curLocation = assembly.Location.ToUpper();
					// Only a name match from a different location is refused; a match at the same
					// path passes, so Init and AddCallbacks run again for it.
					if (assembly.GetName().Name.ToUpper() == assemblyName.ToUpper() && curLocation != uAssemblyFilename)
					{
						MessageBox.Show("Assembly " + assemblyName + " has been previously loaded from another location. FeatureCAM must be restarted to load the same assembly from a new location");
						return false;
					}
				}

				// The assembly stays in the current domain for the life of the process, so Unload
				// can only detach handlers.
				var asm = Assembly.LoadFrom(assemblyFilename);

				Init(asm);
				AddCallbacks(asm);

				// Recorded only after Init and AddCallbacks succeed; an exception from a plug-in
				// method reaches the catch below and leaves the path unrecorded.
				loadDict[assemblyFilename] = true;
				return true;
			}
			catch (Exception)
			{
				MessageBox.Show("There was an error loading your .net plugin. Please contact FeatureCAM support for further information.");
				return false;
			}
		}

		public void Init(Assembly assembly)
		{
			// For each type, its InitAssembly methods run before its own Application and Addin
			// properties are set; Invoke with null arguments requires them to be static and
			// parameterless.
			foreach (var type in assembly.GetTypes())
			{
				foreach (var mi in type.GetMethods())
				{
					if (mi.Name == "InitAssembly")
						mi.Invoke(null, null);
				}

				foreach (var prop in type.GetProperties())
				{
					if (prop.CanWrite)
					{
						// CanWrite guarantees a setter, and GetSetMethod(true) also returns a
						// non-public one; a failed cast throws into Load's catch.
						if (prop.Name == "Application" && prop.GetSetMethod(true).IsStatic)
							prop.SetValue(null, (FeatureCAM.Application)GetActiveObject("FeatureCAM.Application"), null);

						if (prop.Name == "Addin" && prop.GetSetMethod(true).IsStatic)
							prop.SetValue(null, (FeatureCAM.FMDllAddIn)GetActiveObject("FeatureCAM.FMDllAddIn"), null);
					}
				}
			}
		}

		/// <summary>
		/// Where there is no running-object table (Mono), the host registers its running objects
		/// in the domain's data under their ProgIds.
		/// </summary>
		private static object GetActiveObject(string progId)
		{
			// Marshal.GetActiveObject looks the ProgId up in the running-object table.
			try { return Marshal.GetActiveObject(progId); }
			catch (NotImplementedException) { return AppDomain.CurrentDomain.GetData(progId); }
		}

		public void Unload(string assemblyFilename)
		{
			var assembly = GetLoadedAssemblyByPath(assemblyFilename);
			if (assembly != null)
			{
				RemoveCallbacks(assembly);
			}

			// The entry stays in the dictionary with false, so OnClose still visits it.
			if (IsLoaded(assemblyFilename)) loadDict[assemblyFilename] = false;
		}

		/// <summary>
		/// Returns the first public method with that name in type and method order; later types or
		/// overloads with the same name are never found.
		/// </summary>
		private bool GetCallbackByName(Assembly assembly, string functionName, out MethodInfo callback)
		{
			callback = null;
			foreach (var type in assembly.GetTypes())
			{
				foreach (var mi in type.GetMethods())
				{
					if (mi.Name == functionName)
					{
						callback = mi;
						return true;
					}
				}
			}
			return false;
		}

		public void AddCallbacks(Assembly assembly)
		{
			if (assembly == null)
				return;

			foreach (var type in assembly.GetTypes())
			{
				// GetMethod by name alone throws AmbiguousMatchException when the method is
				// overloaded, which ends the loop.
				var miAttach = type.GetMethod("AttachEventHandlers");
				if (miAttach != null)
					miAttach.Invoke(null, null);
			}
		}

		public void RemoveCallbacks(Assembly assembly)
		{
			if (assembly == null)
				return;

			foreach (var type in assembly.GetTypes())
			{
				var miRelease = type.GetMethod("RemoveEventHandlers");
				if (miRelease != null)
					miRelease.Invoke(null, null);
			}
		}

		public bool IsValidManaged(string assemblyFilename)
		{
			try
			{
				// Reads the manifest without loading the assembly; a native DLL gives
				// BadImageFormatException, while other exceptions such as ArgumentException for an
				// empty path propagate.
				AssemblyName.GetAssemblyName(assemblyFilename);
				return true;
			}
			catch (BadImageFormatException)
			{
				return false;
			}
			catch (FileLoadException)
			{
				return false;
			}
			catch (FileNotFoundException)
			{
				return false;
			}
		}

		public bool OnConnect(string assemblyFilename, int flags)
		{
			var assembly = GetLoadedAssemblyByPath(assemblyFilename);

			if (assembly != null)
			{
				foreach (var type in assembly.GetTypes())
				{
					var miConnect = type.GetMethod("OnConnect");
					if (miConnect != null)
					{
						// Only the first type with a public OnConnect is called; the first
						// argument is null and the int is cast, so 1 becomes
						// eAIF_ConnectProgramStart.
						object[] parameters = { null, (FeatureCAM.tagFMAddInFlags)flags };
						miConnect.Invoke(null, parameters);
						return true;
					}
				}
			}

			return false;
		}

		public bool OnDisConnect(string assemblyFilename, int flags)
		{
			var assembly = GetLoadedAssemblyByPath(assemblyFilename);

			if (assembly != null)
			{
				foreach (var type in assembly.GetTypes())
				{
					var miDisconnect = type.GetMethod("OnDisConnect");
					if (miDisconnect != null)
					{
						// Unlike OnConnect, the disconnect method takes only the flags, for
						// example 3 as eAIF_DisConnectProgramExit.
						object[] parameters = { (FeatureCAM.tagFMAddInFlags)flags };
						miDisconnect.Invoke(null, parameters);
						return true;
					}
				}
			}

			return false;
		}

		private Assembly GetLoadedAssemblyByPath(string assemblyFilename)
		{
			foreach (var assembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				// Location is a full path, so a relative or differently formed path to the same
				// file matches nothing and yields null.
				if (!assembly.IsDynamic && assembly.Location.ToUpper() == assemblyFilename.ToUpper())
					return assembly;
			}

			return null;
		}

		public bool IsLoaded(string assemblyFilename)
		{
			bool loaded;
			// An unknown path gives false, the same as one that was unloaded.
			var success = loadDict.TryGetValue(assemblyFilename, out loaded);
			return success && loaded;
		}

		public bool OnClose()
		{
			try
			{
				// Any exception, such as a null property value, stops releasing the remaining
				// plug-ins and returns false. A managed host object is only cleared.
				foreach (var plugin in loadDict.Keys)
				{
					var assembly = GetLoadedAssemblyByPath(plugin);
					if (assembly != null)
					{
						foreach (var type in assembly.GetTypes())
						{
							foreach (var prop in type.GetProperties())
							{
								if (prop.Name == "Application" || prop.Name == "Addin")
								{
									var value = prop.GetValue(null, null);
									// FinalReleaseComObject drops every reference this domain
									// holds on the host object's wrapper.
									if (Marshal.IsComObject(value)) Marshal.FinalReleaseComObject(value);
									prop.SetValue(null, null, null);
								}
							}
						}
					}
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}

		public void CallFunction(string assemblyFilename, string functionName)
		{
			MethodInfo callback = null;

			var assembly = GetLoadedAssemblyByPath(assemblyFilename);
			// Nothing happens when the assembly or method is missing; an exception from the
			// callback surfaces as TargetInvocationException.
			if (assembly != null && GetCallbackByName(assembly, functionName, out callback))
			{
				callback.Invoke(null, null);
			}
		}

		public bool HasFunction(string assemblyFilename, string functionName)
		{
			MethodInfo callback = null;

			var assembly = GetLoadedAssemblyByPath(assemblyFilename);
			// Uses the same lookup as CallFunction, so true means CallFunction would find a method
			// to invoke.
			return assembly != null && GetCallbackByName(assembly, functionName, out callback);
		}
	}
}
