using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using Autodesk.iLogic.Exec.Security;
using Autodesk.iLogic.Interfaces;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.VisualBasic;

namespace Autodesk.iLogic.Exec
{
    /// <summary>
    /// The compile half of AppDomExec: compiles the Visual Basic rule text with Roslyn into the
    /// CompilerResults form, checks it for unsafe code when asked, and registers the result.
    /// </summary>
    public partial class AppDomExec
    {
        /// <summary>
        /// Domain data: the unsafe items the check found in the registered assembly (a
        /// HashSet of names, empty when none or when no check was asked for).
        /// </summary>
        public const string UnsafeItemsPropertyName = "UnsafeItems";

        private void CompileCodeHere()
        {
            AppDomain curDomain = AppDomain.CurrentDomain;
            RegisterAssembly(null);
            curDomain.SetData(UnsafeItemsPropertyName, new HashSet<string>());

            string[] sources = { CodeText };
            List<string> dllNames = new List<string>(ExternalReferences.ReferencedSystemDlls);
            dllNames.Add(typeof(IRulesHost).Assembly.GetName().Name + ".dll");
            dllNames.Add("Autodesk.Inventor.Interop.dll");
            AssemblyFinder finder = new AssemblyFinder(dllNames, FindInSearchDirs);
            List<string> dllPaths = new List<string> { typeof(object).Assembly.Location };
            foreach (string found in finder.FoundDllNames)
            {
                string path = Path.IsPathRooted(found) ? found : FindInSearchDirs(found);
                OurDomainManager.AddDllRef(path);
                dllPaths.Add(path);
            }

            // The same sources and references give the same name, so an unchanged rule is not
            // compiled again, unless a referenced DLL is recent or its file went with the temp files.
            string assemName = "Rule" + RuleSourceHash.Calculate(dllPaths, new List<string>(), sources);
            Assembly assem = OurDomainManager.FindLoadedAssembly(assemName);
            if (OurDomainManager.GetData<bool>(curDomain, OurDomainManager.ADllIsRecentPropertyName)
                || (assem != null && !File.Exists(assem.Location)))
            {
                assemName += "_" + OurDomainManager.GetData<int>(curDomain, OurDomainManager.DllCountPropertyName);
                assem = OurDomainManager.FindLoadedAssembly(assemName);
            }
            string assemPath = assem != null ? assem.Location : null;
            if (assem == null)
            {
                CompilerResults results = CompileVisualBasic(assemName, sources, dllPaths);
                TempFiles.Add(results.TempFiles);
                if (results.Errors.HasErrors)
                {
                    ProcessCompilerErrors(results, new List<string>(), new List<string>(), curDomain);
                    return;
                }
                assemPath = results.PathToAssembly;
            }

            if (m_checkUnsafeCode)
            {
                HashSet<string> unsafeItems = RuleCodeChecker.Check(assemPath,
                    RuleSourceSafety.FindUnsafeType(CodeText.Split('\n')));
                unsafeItems.UnionWith(finder.UnsafeDllNames);
                curDomain.SetData(UnsafeItemsPropertyName, unsafeItems);
            }
            RegisterAssembly(assem ?? Assembly.LoadFrom(assemPath));
        }

        /// <summary>
        /// A bare DLL name is looked for beside this assembly, then in the framework folder;
        /// a name found in neither comes back as it is.
        /// </summary>
        private string FindInSearchDirs(string dllName)
        {
            foreach (string dir in new[] { m_parentAssemDir, RuntimeEnvironment.GetRuntimeDirectory() })
            {
                if (string.IsNullOrEmpty(dir))
                    continue;
                string path = Path.Combine(dir, dllName);
                if (File.Exists(path))
                    return path;
            }
            return dllName;
        }

        /// <summary>
        /// Rules are Visual Basic with Option Strict off; the My namespace is built in only for
        /// rules that use it.
        /// </summary>
        private CompilerResults CompileVisualBasic(string assemName, string[] sources, List<string> dllPaths)
        {
            string dir = Path.Combine(Path.GetTempPath(), "iLogicRules");
            Directory.CreateDirectory(dir);
            CompilerResults results = new CompilerResults(new TempFileCollection(dir, false));
            results.PathToAssembly = Path.Combine(dir, assemName + ".dll");

            var symbols = new List<KeyValuePair<string, object>>();
            if (MyNamespaceFinder.UsesMy(sources))
                symbols.Add(new KeyValuePair<string, object>("_MyType", "Windows"));
            var parseOptions = new VisualBasicParseOptions(preprocessorSymbols: symbols);
            var trees = new List<SyntaxTree>();
            for (int i = 0; i < sources.Length; i++)
            {
                string fileName = i == 0 ? CodeName + ".vb" : CodeName + "." + i + ".vb";
                trees.Add(VisualBasicSyntaxTree.ParseText(sources[i], parseOptions, fileName));
            }
            var references = new List<MetadataReference>();
            foreach (string path in dllPaths)
            {
                if (File.Exists(path))
                    references.Add(MetadataReference.CreateFromFile(path));
            }
            var options = new VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary,
                optionStrict: OptionStrict.Off, optionInfer: true, parseOptions: parseOptions);
            var compilation = VisualBasicCompilation.Create(assemName, trees, references, options);

            Microsoft.CodeAnalysis.Emit.EmitResult emitted;
            using (FileStream dll = File.Create(results.PathToAssembly))
                emitted = compilation.Emit(dll);
            results.TempFiles.AddFile(results.PathToAssembly, true);
            foreach (Diagnostic diag in emitted.Diagnostics)
            {
                if (diag.Severity != DiagnosticSeverity.Error && diag.Severity != DiagnosticSeverity.Warning)
                    continue;
                FileLinePositionSpan span = diag.Location.GetLineSpan();
                results.Errors.Add(new CompilerError(span.Path, span.StartLinePosition.Line + 1,
                    span.StartLinePosition.Character + 1, diag.Id, diag.GetMessage())
                    { IsWarning = diag.Severity == DiagnosticSeverity.Warning });
            }
            return results;
        }
    }
}
