/*
 * Tests drive AssemblyManager as a host would, loading the PWordPrompt add-in assembly and
 * checking what it hands over and what it refuses. The constructor marks a StandInApplication as
 * running and remembers a sample configuration, and each test then calls Load before using the
 * add-in. Message boxes that the add-in raises are handled through Windows.Run. There, a second
 * delegate checks the box's text and closes it. The last test shows that OnClose clears the
 * add-in's static Launch.Application and Launch.Addin.
 */
using System;
using System.IO;
using FeatureCAM;
using PWordPrompt;
using PWordPrompt.Tests;
using Xunit;

namespace AssemblyManager.Tests
{
    /// <summary>001 as the host drives it, with 015 as the add-in and the stand-in as the running host.</summary>
    public class AssemblyManagerTests
    {
        readonly StandInApplication app = new StandInApplication();
        readonly AssemblyManager host = new AssemblyManager();
        /// <summary>
        /// The add-in path is the location of the assembly that holds Launch, so the assembly being
        /// loaded is the one the test already references.
        /// </summary>
        readonly string addin = typeof(Launch).Assembly.Location;

        /// <summary>
        /// xUnit builds a new instance for every test, so each test starts with a running
        /// application and the sample configuration remembered.
        /// </summary>
        public AssemblyManagerTests()
        {
            app.MakeRunning();
            Windows.RememberConfig(Windows.SampleConfig);
        }

        [Fact]
        public void F1_load_hands_the_running_host_to_the_addin_and_refuses_a_missing_file_or_a_second_copy()
        {
            Assert.False(host.Load(Path.Combine(Path.GetTempPath(), "NoSuchAddin.dll"), "NoSuchAddin"));
            Assert.True(host.Load(addin, "PWordPrompt"));
            // Load gives the add-in the exact running application object, not a copy of it.
            Assert.Same(app, Launch.Application);
            Assert.NotNull(Launch.Addin);

            // A folder with a GUID name gives the copy a new path but the same file name, so the
            // second Load sees the same assembly coming from another location.
            var copy = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "PWordPrompt.dll");
            Directory.CreateDirectory(Path.GetDirectoryName(copy));
            File.Copy(addin, copy);
            bool loaded = true;
            Windows.Run(() => loaded = host.Load(copy, "PWordPrompt"), box =>
            {
                Assert.Contains("previously loaded from another location", Windows.MessageText(box));
                box.Close();
            });
            Assert.False(loaded);
            // A refused copy is not recorded, so IsLoaded stays false for its path.
            Assert.False(host.IsLoaded(copy));
        }

        [Fact]
        public void F2_connect_disconnect_unload()
        {
            Assert.True(host.IsValidManaged(addin));
            Assert.False(host.IsValidManaged(Windows.SampleConfig));
            host.Load(addin, "PWordPrompt");
            Assert.True(host.IsLoaded(addin));
            // The flags are cast to int because OnConnect and OnDisConnect take the flag value as
            // an int.
            Assert.True(host.OnConnect(addin, (int)tagFMAddInFlags.eAIF_ConnectUserLoad));
            Assert.True(host.OnDisConnect(addin, (int)tagFMAddInFlags.eAIF_DisConnectUserUnLoad));
            host.Unload(addin);
            Assert.False(host.IsLoaded(addin));
        }

        [Fact]
        public void F3_run_a_button_by_name_then_close_releases_the_host()
        {
            host.Load(addin, "PWordPrompt");
            Assert.True(host.HasFunction(addin, "OperationPWordPrompt"));
            Assert.False(host.HasFunction(addin, "NoSuchButton"));

            // No operation is selected in the stand-in document.
            Windows.Run(() => host.CallFunction(addin, "OperationPWordPrompt"), box =>
            {
                Assert.Equal("Please select an operation first.", Windows.MessageText(box));
                box.Close();
            });

            // After OnClose returns true, the add-in's statics are checked to be null.
            Assert.True(host.OnClose());
            Assert.Null(Launch.Application);
            Assert.Null(Launch.Addin);
        }
    }
}
