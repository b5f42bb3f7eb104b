/*
 * Compiles VB rule source in a separate AppDomain through AppDomExec, with a nested Host class
 * acting as both the rules host and the error list. Rule builds a fixed rule class around a Main
 * body and an init body, and Compile returns a string that Assembly.Load accepts, or "" when
 * compilation fails. The tests cover several things: compile errors with their line numbers, and
 * unsafe calls recorded in the domain's data. They also check that init, main and output run in
 * that order, and that compiled results are cached by source until TempFiles.DeleteAll. Helper
 * classes for reference lookup, class scanning and external source numbering are checked on their
 * own.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Autodesk.iLogic.Exec;
using Autodesk.iLogic.Interfaces;
using Inventor;
using Xunit;

namespace Autodesk.iLogic.Exec.Tests
{
    /// <summary>
    /// xUnit calls Dispose after each test, so the compiled rule files in TempFiles do not carry
    /// over into the next test.
    /// </summary>
    public class RuleEngineTests : IDisposable
    {
        public void Dispose() => TempFiles.DeleteAll();

        /// <summary>
        /// GetErrorList returns the host itself, so each compiler error is stored in Errors as
        /// "line number". GetUserLineNum passes the compiled line through unchanged, so reported
        /// lines are lines of the generated source.
        /// </summary>
        private class Host : IRulesHost, IErrorList
        {
            public readonly List<string> Errors = new List<string>();
            public string Messages = "";
            public Document Document { get; } = new StandInDocument("Part1.ipt");
            public ICadDoc ThisDoc => null;
            public ICadDrawing ThisDrawing => null;
            public IErrorList GetErrorList() => this;
            public string CompileErrorDialogTitle(string ruleName) => ruleName;
            public int GetUserLineNum(int compiledLine) => compiledLine;
            public bool ShowCompilerErrors => true;
            /// <summary>
            /// Only the error text is kept; warnings and the title are dropped.
            /// </summary>
            public void SetCompilerMessages(string errors, string warnings, string title) => Messages = errors;
            public void SetSource(RuleSourceType sourceType, string sourceName) { }
            public void AddErrorMessage(int line, int column, bool isWarning, string errorNumber, string errorText) => Errors.Add(line + " " + errorNumber);
        }

        // The checker allows the references of the loaded core assembly, as when the core runs rules.
        static RuleEngineTests() => Assembly.Load("Autodesk.iLogic.Core");

        private readonly Host host = new Host();
        /// <summary>
        /// One domain per test instance; the unsafe-item set and scanned class names are read back
        /// from its data with GetData.
        /// </summary>
        private readonly AppDomain domain = new OurDomainManager("test").GetOrCreateOtherDomain(null);

        private static string Rule(string main, string init = "") =>
            "Imports Autodesk.iLogic.Interfaces\nPublic Class TestRule\nImplements IRuleInterface\nPrivate h As IRulesHost\n" +
            "Public Sub SetHost(host As IRulesHost) Implements IRuleInterface.SetHost\nh = host\nEnd Sub\n" +
            "Public Sub RuleParametersInit() Implements IRuleInterface.RuleParametersInit\n" + init + "\nEnd Sub\n" +
            "Public Sub RuleParametersOutput() Implements IRuleInterface.RuleParametersOutput\nh.Document.DisplayName &= \"o\"\nEnd Sub\n" +
            "Public Sub Main() Implements IRuleInterface.Main\n" + main + "\nEnd Sub\nEnd Class\n";

        private string Compile(string code, bool check = false) =>
            new AppDomExec { HostInterface = host }.CompileCodeInOtherDomain(domain, "rule", code, check);

        [Fact]
        public void R1_CompileErrorGoesToTheErrorListWithItsLine()
        {
            Assert.Equal("", Compile(Rule("Dim x As Integer = \"a\" +")));
            Assert.Contains("15 BC30201", host.Errors);
            Assert.Contains("Error on Line 15: ", host.Messages);
        }

        /// <summary>
        /// Indirect calls are still caught: a lambda or an AddressOf delegate around File.Delete is
        /// reported as System.IO.File.Delete, and a late-bound Launch on an Object that holds the
        /// host is reported as ThisDoc.Launch.
        /// </summary>
        [Theory]
        [InlineData("Dim n As Integer = h.Document.DisplayName.Length", null)]
        [InlineData("System.IO.File.Delete(h.Document.FullFileName)", "System.IO.File.Delete")]
        [InlineData("My.Computer.FileSystem.DeleteFile(h.Document.FullFileName)", "Microsoft.VisualBasic.MyServices.FileSystemProxy.DeleteFile")]
        [InlineData("Dim o As Object = h\no.Launch(\"notepad\")", "ThisDoc.Launch")]
        [InlineData("Dim f As System.Action(Of String) = Sub(p) System.IO.File.Delete(p)\nf(h.Document.FullFileName)", "System.IO.File.Delete")]
        [InlineData("Dim f As System.Action(Of String) = AddressOf System.IO.File.Delete\nf(h.Document.FullFileName)", "System.IO.File.Delete")]
        public void R2_UnsafeCodeIsReported(string main, string unsafeItem)
        {
            // With checking on, even the unsafe rules still compile to a non-empty result; what
            // was found is left as a HashSet in the domain data under UnsafeItemsPropertyName.
            Assert.NotEqual("", Compile(Rule(main), true));
            var items = (HashSet<string>)domain.GetData(AppDomExec.UnsafeItemsPropertyName);
            if (unsafeItem == null)
                Assert.Empty(items);
            else
                Assert.Contains(unsafeItem, items);
        }

        [Fact]
        public void R3_CompiledRuleRunsInitMainAndOutput()
        {
            var exec = new AppDomExec { HostInterface = host };
            // Init sets "i", Main appends "m" and output appends "o", so "imo" proves the order
            // init, Main, output.
            exec.ExecCodeInOtherDomain(domain, Compile(Rule("h.Document.DisplayName &= \"m\"", "h.Document.DisplayName = \"i\"")));
            Assert.Equal("imo", host.Document.DisplayName);
        }

        [Fact]
        public void R4_SameSourceIsCompiledOnceAndItsFileGoesWithTheTempFiles()
        {
            string first = Compile(Rule("System.Console.WriteLine(My.Computer.Name)"));
            // Identical source returns the same result, which shows the compile is cached by
            // source text.
            Assert.Equal(first, Compile(Rule("System.Console.WriteLine(My.Computer.Name)")));
            Assert.NotEqual(first, Compile(Rule("")));
            string path = Assembly.Load(first).Location;
            // Deleting the temp files removes the compiled file and drops the cache entry, so the
            // same source then compiles to a new result.
            TempFiles.DeleteAll();
            Assert.False(File.Exists(path));
            Assert.NotEqual(first, Compile(Rule("System.Console.WriteLine(My.Computer.Name)")));
        }

        [Fact]
        public void R4_ReferencedDllNamesAndClassScan()
        {
            // The second argument is a name mapper, identity here; "Foo" cannot be resolved and
            // comes back as "Foo.dll", while System.Xml resolves to its loaded assembly's
            // location.
            var finder = new AssemblyFinder(new[] { "System.Xml", "Foo" }, name => name);
            Assert.Contains("Foo.dll", finder.FoundDllNames);
            Assert.Contains(typeof(System.Xml.XmlDocument).Assembly.Location, finder.FoundDllNames);

            var scan = new AssemblyWithClassInfo { FileName = typeof(StandInDocument).Assembly.Location };
            // Only classes that have a member from the valid names list are recorded:
            // StandInDocument has DisplayName, StandInServer does not.
            scan.SetValidNames(new List<NameWithReadOnlySetting> { new NameWithReadOnlySetting("DisplayName", false) });
            scan.ScanDll();
            var classes = (List<ClassWithFieldNames>)domain.GetData("ScannedNames");
            Assert.Contains("StandInDocument", classes.ConvertAll(c => c.ClassName));
            Assert.DoesNotContain("StandInServer", classes.ConvertAll(c => c.ClassName));
        }

        [Fact]
        public void R4_ExternalSourceNumbers()
        {
            // The number between the rule name and ".vb" is the source number; a name with none
            // gives 0.
            Assert.Equal(3, ExternalSources.GetSourceFileNumber("rule.3.vb"));
            Assert.Equal(0, ExternalSources.GetSourceFileNumber("rule.vb"));
            RuleSourceType type = RuleSourceType.Main;
            // Number 4, with two file names and three rule names, gives "r2" and switches the type
            // to VbExternal, while number 6 gives "" and sets the type back to Main.
            Assert.Equal("r2", ExternalSources.GetSourceName(4, new[] { "a.vb", "b.vb" }, new[] { "r1", "r2", "r3" }, ref type));
            Assert.Equal(RuleSourceType.VbExternal, type);
            Assert.Equal("", ExternalSources.GetSourceName(6, new[] { "a.vb", "b.vb" }, new[] { "r1", "r2", "r3" }, ref type));
            Assert.Equal(RuleSourceType.Main, type);
        }
    }
}
