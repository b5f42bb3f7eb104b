/*
 * Runs iLogic rules through an activated PluginServer against a StandInDocument whose file really
 * exists on disk. Safe rule text changes the document, and unsafe rule text is refused before it
 * can delete the file. Compile errors reach Trace, where a TextWriterTraceListener added in the
 * constructor and removed in Dispose collects them. A second test reads the non-public
 * iLogicCentral by reflection and adds a folder to its external rule directories, so that a rule
 * file saved there can be found by name.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Autodesk.iLogic.Core;
using Inventor;
using Xunit;

namespace Autodesk.iLogic.Plugin.Tests
{
    public class PluginServerTests : IDisposable
    {
        private readonly PluginServer server = new PluginServer();
        private readonly StandInDocument doc;
        /// <summary>
        /// The folder name is fixed, so every test instance uses the same folder and overwrites
        /// Part1.ipt.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "PluginServerTests");
        private readonly StringWriter trace = new StringWriter();
        private readonly TextWriterTraceListener listener;

        public PluginServerTests()
        {
            Directory.CreateDirectory(dir);
            doc = new StandInDocument(Path.Combine(dir, "Part1.ipt"));
            // The file is written so the unsafe rules below have something real to delete and the
            // test can see it survived.
            System.IO.File.WriteAllText(doc.FullFileName, "part");
            listener = new TextWriterTraceListener(trace);
            Trace.Listeners.Add(listener);
            server.Activate(new StandInAddInSite(new StandInServer()), true);
        }

        public void Dispose()
        {
            server.Deactivate();
            // The listener is removed so listeners do not pile up on the process-wide Trace across
            // tests.
            Trace.Listeners.Remove(listener);
        }

        private iLogicAutomation Automation => (iLogicAutomation)server.Automation;

        [Fact]
        public void R5_SafeRuleRunsUnsafeRuleIsRefusedCompileErrorsGoToTheTrace()
        {
            // "Part1.ipt" has 9 characters, so the rule sets the name to "n9".
            Assert.True(Automation.RunRuleText(doc, "safe", "ThisDocument.DisplayName = \"n\" & ThisDocument.DisplayName.Length"));
            Assert.Equal("n9", doc.DisplayName);

            Assert.False(Automation.RunRuleText(doc, "unsafe", "System.IO.File.Delete(ThisDocument.FullFileName)"));
            Assert.False(Automation.RunRuleText(doc, "unsafeMy", "My.Computer.FileSystem.DeleteFile(ThisDocument.FullFileName)"));
            Assert.True(System.IO.File.Exists(doc.FullFileName));

            Assert.False(Automation.RunRuleText(doc, "broken", "\nDim x As Integer = \"a\" +"));
            // Flushing makes the listener write out what it buffered before the text is read.
            Trace.Flush();
            Assert.Contains("Error on Line 2: ", trace.ToString());
        }

        [Fact]
        public void R6_ExternalRuleIsFoundInTheSettingsFoldersWithTheDefaultExtension()
        {
            var central = (iLogicCentral)typeof(PluginServer).GetProperty("iLogicCentral", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(server);
            var settings = central.CommonSettings;
            int changes = 0;
            settings.ExternalRuleDirsChanged += (s, e) => changes++;
            // The file is saved with the default extension, so RunExternalRule finds it by the
            // bare name "Rename".
            System.IO.File.WriteAllText(Path.Combine(dir, "Rename" + settings.ExternalRuleDefaultExtension), "ThisDocument.DisplayName = \"renamed\"");

            // The folder is not yet among the external rule directories, so the rule is not found
            // and the call returns false.
            Assert.False(Automation.RunExternalRule(doc, "Rename"));
            settings.ExternalRuleDirs = new List<string> { dir };
            // Assigning the list raises ExternalRuleDirsChanged exactly once.
            Assert.Equal(1, changes);
            Assert.True(Automation.RunExternalRule(doc, "Rename"));
            Assert.Equal("renamed", doc.DisplayName);
        }
    }
}
