/*
 * Runs the PWordPrompt add-in through AssemblyManager. Each test instance marks the app as
 * running, remembers the sample configuration in a fresh settings folder, then loads and connects
 * the add-in. Buttons are invoked by name with CallFunction. Windows.Run hands each window the
 * call opens, in order, to the next answer, so the answer list must name every expected dialog and
 * file picker. Results are read from the dialog's private PWords list and from the post-word
 * attributes written back to operations and to the document.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using FeatureCAM;
using Xunit;

namespace PWordPrompt.Tests
{
    /// <summary>The add-in as the host runs it: loaded and connected through 001, buttons called by name.</summary>
    public class PWordPromptTests
    {
        /// <summary>
        /// Every attribute in these tests uses this id; the integer index selects the word.
        /// </summary>
        const tagFMAttributeId PWord = tagFMAttributeId.eAID_PostPword;
        readonly StandInApplication app = new StandInApplication();
        readonly AssemblyManager.AssemblyManager host = new AssemblyManager.AssemblyManager();
        readonly string addin = typeof(Launch).Assembly.Location;

        public PWordPromptTests()
        {
            // The remembered configuration must exist before connecting, and Load must succeed
            // before OnConnect is called.
            app.MakeRunning();
            Windows.RememberConfig(Windows.SampleConfig);
            Assert.True(host.Load(addin, "PWordPrompt"));
            host.OnConnect(addin, (int)tagFMAddInFlags.eAIF_ConnectUserLoad);
        }

        /// <summary>
        /// PWords is private, so it is read by reflection; it holds one entry per configured word,
        /// in display order.
        /// </summary>
        static List<PWord> Words(Form dialog) => (List<PWord>)typeof(PWordPromptDialog).GetField("PWords", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(dialog);

        [Fact]
        public void F4_connect_adds_the_two_buttons_and_disconnect_removes_them()
        {
            // Connecting adds both buttons to Utilities, in this order.
            Assert.Equal(new[] { ("Utilities", "OperationPWordPrompt"), ("Utilities", "MachiningAttributesPWordPrompt") }, app.Bars.Buttons);
            host.OnDisConnect(addin, (int)tagFMAddInFlags.eAIF_DisConnectUserUnLoad);
            Assert.Empty(app.Bars.Buttons);
        }

        [Fact]
        public void F5_operation_prompt_shows_and_writes_the_selected_operations_words()
        {
            var doc = app.Document;
            var first = doc.AddOperation("Face", true);
            var other = doc.AddOperation("Drill");
            // Word 3 is set only on the document, and word 1 only on the first operation.
            doc.SetAttribute(PWord, 3, "G55");
            first.SetAttribute(PWord, 1, "500", false, false);

            Windows.Run(() => host.CallFunction(addin, "OperationPWordPrompt"), dialog =>
            {
                var words = Words(dialog);
                Assert.Equal(new[] { "Program Number", "Coolant Through Spindle", "Work Offset" }, words.Select(w => w.label));
                // Empty texts become null, so the untouched checkbox word compares as unset. Word
                // 3 shows the document's G55.
                Assert.Equal(new[] { "500", null, "G55" }, words.Select(w => w.control.Text == "" ? null : w.control.Text));
                // Only word 1, which the operation itself holds, is marked "*" as overridden.
                Assert.Equal(new[] { "*", "", "" }, words.Select(w => w.isOverrideLabel.Text));
                words[0].control.Text = "1234";
                ((CheckBox)words[1].control).Checked = true;
                Windows.Click(dialog, "Ok");
            });

            Assert.Equal("1234", first[PWord, 1]);
            Assert.Equal("1", first[PWord, 2]);
            Assert.Equal("G55", first[PWord, 3]);
            // Word 3 still reads G55 through the indexer, yet the operation holds no key of its
            // own for it, so Ok did not copy the inherited value down.
            Assert.False(first.Attributes.ContainsKey((PWord, "3")));
            // Operations outside the selection are left untouched.
            Assert.Empty(other.Attributes);
            // One Ok gives exactly one document invalidation.
            Assert.Equal(1, doc.Invalidations);

            // Choosing a drop-down's opening entry again takes its override mark away.
            Windows.Run(() => host.CallFunction(addin, "OperationPWordPrompt"), dialog =>
            {
                var offset = Words(dialog)[2];
                // The opening index is whatever entry the dialog chose on load.
                int opening = ((ComboBox)offset.control).SelectedIndex;
                ((ComboBox)offset.control).SelectedIndex = opening + 1;
                Assert.Equal("*", offset.isOverrideLabel.Text);
                ((ComboBox)offset.control).SelectedIndex = opening;
                Assert.Equal("", offset.isOverrideLabel.Text);
                Windows.Click(dialog, "Cancel");
            });

            // A word that the first selected operation lacks, left alone, stays on the others.
            doc.Selection.Insert(0, other);
            Windows.Run(() => host.CallFunction(addin, "OperationPWordPrompt"), dialog => Windows.Click(dialog, "Ok"));
            Assert.Equal("1234", first[PWord, 1]);
        }

        [Fact]
        public void F6_machining_attributes_defaults_reset_and_cancel()
        {
            var doc = app.Document;
            doc.SetAttribute(PWord, 1, "500");

            Windows.Run(() => host.CallFunction(addin, "MachiningAttributesPWordPrompt"), dialog =>
            {
                Assert.Equal("Machining Attributes PWord Prompt", dialog.Text);
                Windows.Click(dialog, "Load Default Values");
                // After the click, the words hold 500, 1 and G54; word 1 keeps the document's 500.
                Assert.Equal(new[] { "500", "1", "G54" }, Words(dialog).Select(w => w.value));
                Windows.Click(dialog, "Ok");
            });
            Assert.Equal(new object[] { "500", "1", "G54" }, new object[] { doc[PWord, 1], doc[PWord, 2], doc[PWord, 3] });

            Windows.Run(() => host.CallFunction(addin, "MachiningAttributesPWordPrompt"), dialog =>
            {
                Windows.Click(dialog, "Reset All");
                Windows.Click(dialog, "Ok");
            });
            // Reset All followed by Ok removes every attribute from the document.
            Assert.Empty(doc.Attributes);

            doc.SetAttribute(PWord, 1, "500");
            Windows.Run(() => host.CallFunction(addin, "MachiningAttributesPWordPrompt"), dialog =>
            {
                Words(dialog)[0].control.Text = "42";
                Windows.Click(dialog, "Cancel");
            });
            // Cancel discards the typed 42.
            Assert.Equal("500", doc[PWord, 1]);
        }

        [Fact]
        public void F7_new_configuration_reopens_the_dialog_and_is_remembered()
        {
            var other = Path.Combine(Path.GetTempPath(), System.Guid.NewGuid().ToString("N") + ".txt");
            // Writes a one-line, tab-separated configuration, so the reopened dialog must show a
            // single word.
            File.WriteAllText(other, "Spindle Warmup\t7\t\tWarm the spindle first.\tcheckbox\n");

            // The answers follow the window order: the first dialog, then the file picker opened
            // by the new-configuration button, then the dialog rebuilt from the chosen file.
            Windows.Run(() => host.CallFunction(addin, "MachiningAttributesPWordPrompt"),
                dialog => ((PWordPromptDialog)dialog).newConfigButton.PerformClick(),
                picker => Windows.PickFile(picker, other),
                dialog =>
                {
                    Assert.Equal(new[] { "Spindle Warmup" }, Words(dialog).Select(w => w.label));
                    Windows.Click(dialog, "Cancel");
                });
            // The chosen path is stored as the remembered configuration.
            Assert.Equal(other, File.ReadAllText(Windows.RecentConfig));
            File.Delete(other);
        }

        [Fact]
        public void F7_a_lost_configuration_is_picked_again_and_remembered()
        {
            // The remembered file does not exist, so a picker appears before any dialog.
            Windows.RememberConfig(Path.Combine(Path.GetTempPath(), "no-such-config.txt"));

            Windows.Run(() => host.CallFunction(addin, "MachiningAttributesPWordPrompt"),
                picker => Windows.PickFile(picker, Windows.SampleConfig),
                dialog => Windows.Click(dialog, "Cancel"));
            Assert.Equal(Windows.SampleConfig, File.ReadAllText(Windows.RecentConfig));

            // On first use (nothing remembered), a newer configuration chosen inside the first
            // dialog is the one remembered.
            var other = Path.Combine(Path.GetTempPath(), System.Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(other, "Spindle Warmup\t7\t\tWarm the spindle first.\tcheckbox\n");
            // Deleting the recent-configuration file simulates first use, so the sample must be
            // picked before the dialog opens.
            File.Delete(Windows.RecentConfig);
            Windows.Run(() => host.CallFunction(addin, "MachiningAttributesPWordPrompt"),
                picker => Windows.PickFile(picker, Windows.SampleConfig),
                dialog => ((PWordPromptDialog)dialog).newConfigButton.PerformClick(),
                picker => Windows.PickFile(picker, other),
                dialog => Windows.Click(dialog, "Cancel"));
            Assert.Equal(other, File.ReadAllText(Windows.RecentConfig));
            File.Delete(other);
        }
    }
}
