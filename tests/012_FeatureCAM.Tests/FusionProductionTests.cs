/*
 * Checks the FusionProduction add-in from four angles. A host process run under mono connects and
 * disconnects it. SSUtil expands an HTML setup-sheet template. The add-in's dialog is driven
 * through Harness, which starts a local FactoryProductionServer, points the add-in at it with
 * FP_BASE_URL, and calls private handlers by reflection. OpenDialog sets the plug-in's static
 * Application before calling its button entry, so each dialog sees the two sample setups from
 * AddSampleSetups. Assertions read the dialog's private controls, the files SSUtil writes, and the
 * jobs, tasks and uploads the server records, along with the message texts Harness captured while
 * closing message boxes.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DalvoVel;
using FeatureCAM;
using Xunit;

namespace FusionProduction.Tests
{
    public class FusionProductionTests
    {
        /// <summary>
        /// Only the directory of this assembly is used: it becomes the host's working directory,
        /// where FeatureCAMHost.exe and FusionProduction.dll must both sit.
        /// </summary>
        static readonly string AddIn = typeof(ProjectCyreren.FcProjectCyrerenPlugIn).Assembly.Location;

        [Fact] // F9, through the host example
        public void TheHostExampleConnectsTheAddInWithItsButton()
        {
            // Standard output is redirected so that the lines the host prints can be compared
            // exactly; UseShellExecute must be false for redirection to work.
            var run = new ProcessStartInfo("mono", "FeatureCAMHost.exe FusionProduction.dll")
            {
                WorkingDirectory = Path.GetDirectoryName(AddIn),
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            using (var host = Process.Start(run))
            {
                // Waits at most 60 s, so a hung host fails the test instead of blocking the run.
                Assert.True(host.WaitForExit(60000));
                Assert.Equal(0, host.ExitCode);
                // Trim drops the trailing newline before the split, so exactly two lines are
                // expected: the button registered on connect, then a count of zero once the add-in
                // has disconnected.
                Assert.Equal(new[] { "button Utilities/FusionProduction", "buttons left after disconnect: 0" }, host.StandardOutput.ReadToEnd().Trim().Split('\n'));
            }
        }

        [Fact] // F14
        public void TemplateIsFilledFromTheDocument()
        {
            // SSUtil reads the document from its static fc and looks for templates under
            // htmlTemplateRoot, so both must be set before SetupSheetHTML runs.
            var app = new StandInApplication();
            app.Document.AddSampleSetups();
            SSUtil.fc = app;
            SSUtil.htmlTemplateRoot = Path.GetTempPath();
            // A random name keeps this template apart from files left by earlier runs in the
            // shared temp folder.
            string template = Guid.NewGuid().ToString("N") + ".html";
            // The template covers top-level keys, a tool loop with a nested multi-turret block and
            // an unknown key, the use-order tool loop, and setup loops with nested operation
            // loops.
            File.WriteAllText(Path.Combine(Path.GetTempPath(), template), string.Join("\n",
                "{part.name} {setup_count}",
                "<tool_loop>", "T{tool.number}={tool.name}", "<if_multi_turret>@{tool.turret_name}</if_multi_turret>", "{tool.no_such_key}", "</tool_loop>",
                "<use_order_tool_loop>", "U={use_order_tool.name}", "</use_order_tool_loop>",
                "<setup_loop>", "S={setup.name} {setup.time}", "<operation_loop>", "O{operation.number}={operation.name}/{operation.tool_number}", "L{operation.length_offset_register}", "</operation_loop>", "</setup_loop>"));

            SSUtil.SetupSheetHTML(template);
            // Blank lines are dropped because loop tags and the unknown key expand to empty lines,
            // so only lines with content are compared.
            string[] sheet = File.ReadAllLines(SSUtil.GetSetupSheetHTMLPath()).Where(l => l != "").ToArray();
            // With both setups enabled, "{part.name} {setup_count}" gives "Bracket 2". The
            // if_multi_turret tags stay in the output around the turret name. The Mill's second
            // operation uses tool 2 but offset register 22, so the register is not the tool
            // number. Operation numbers restart at 1 in each setup.
            Assert.Equal(new[] {
                "Bracket 2",
                "T1=EM 12", "<if_multi_turret>@0</if_multi_turret>", "T2=EM 6", "<if_multi_turret>@0</if_multi_turret>",
                "T3=OD Rough", "<if_multi_turret>@0</if_multi_turret>", "T4=OD Finish", "<if_multi_turret>@1</if_multi_turret>",
                "U=EM 12", "U=EM 6", "U=OD Rough", "U=OD Finish",
                "S=Mill 0:08:00", "O1=Rough/1", "L1", "O2=Finish/2", "L22",
                "S=Lathe 0:06:00", "O1=Rough/3", "L3", "O2=Finish/4", "L4" }, sheet);

            // Without a turning setup the multi-turret blocks go.
            ((StandInSetup)app.Document.AllSetups[1]).Enabled = false;
            // Rewrites the same sheet path. With Lathe disabled, the count drops to 1, only the
            // Mill's tools are listed, and the multi-turret blocks vanish together with their
            // tags.
            SSUtil.SetupSheetHTML(template);
            sheet = File.ReadAllLines(SSUtil.GetSetupSheetHTMLPath()).Where(l => l != "").ToArray();
            Assert.Equal(new[] { "Bracket 1", "T1=EM 12", "T2=EM 6", "U=EM 12", "U=EM 6", "S=Mill 0:08:00", "O1=Rough/1", "L1", "O2=Finish/2", "L22" }, sheet);
            File.Delete(Path.Combine(Path.GetTempPath(), template));
        }

        [Fact] // F10
        public void OpeningTheDialogFillsItFromTheServiceAndWritesTheSheets()
        {
            // Harness.Dispose disposes every open form and the server, so the using block cleans
            // up even when an assertion fails.
            using (var h = new Harness())
            {
                // Each setup image, HTML and description file, plus the document image and the
                // sheet, is deleted first, so the Exists checks below prove that opening the
                // dialog wrote them.
                foreach (string file in new[] { "Mill", "Lathe" }.SelectMany(s => new[] { SSUtil.GetSetupImagePath(s), SSUtil.GetSetupHtmlPath(s), SSUtil.GetSetupDescrPath(s) }).Concat(new[] { SSUtil.GetDocumentImagePath(), SSUtil.GetSetupSheetHTMLPath() }))
                    File.Delete(file);
                var dlg = h.OpenDialog();
                // The tenants come from the server, and the first one is selected.
                Assert.Equal(new object[] { "Plant A", "Plant B" }, Harness.Field<ComboBox>(dlg, "tenantList").Items.Cast<object>());
                Assert.Equal("Plant A", Harness.Field<ComboBox>(dlg, "tenantList").Text);
                Assert.Equal(new object[] { "Mill 1", "Lathe 1" }, Harness.Field<ComboBox>(dlg, "workstationList").Items.Cast<object>());
                Assert.Equal("Bracket", Harness.Field<TextBox>(dlg, "job_name").Text);
                var rows = Harness.Field<ListView>(dlg, "setups_listview").Items.Cast<ListViewItem>();
                // Each row's subitems are joined with spaces. The middle number is the value later
                // sent as taskNumber, as the Send test's "Mill 10 W1" shows.
                Assert.Equal(new[] { "Mill 10 8", "Lathe 20 6" }, rows.Select(r => string.Join(" ", r.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))));
                // Stock dimensions appear with two decimals each.
                Assert.Contains("100.00 x60.00 x25.00", Harness.Field<RichTextBox>(dlg, "StockDescRichText").Text);
                foreach (string setup in new[] { "Mill", "Lathe" })
                {
                    Assert.True(File.Exists(SSUtil.GetSetupImagePath(setup)));
                    Assert.Contains("<h2>" + setup + "</h2>", File.ReadAllText(SSUtil.GetSetupHtmlPath(setup)));
                    Assert.Contains("<b>" + setup + "</b>", File.ReadAllText(SSUtil.GetSetupDescrPath(setup)));
                }
                Assert.True(File.Exists(SSUtil.GetDocumentImagePath()));
                Assert.Contains("<h3>Lathe</h3>", File.ReadAllText(SSUtil.GetSetupSheetHTMLPath()));
                // Generating the per-setup images while opening must leave every setup enabled.
                Assert.All(h.App.Document.AllSetups, s => Assert.True(s.Enabled));
            }
        }

        [Fact] // F11
        public void SendCreatesTheJobWithATaskPerSetupAndTheirUploads()
        {
            using (var h = new Harness())
            {
                var dlg = h.OpenDialog();
                Harness.Field<TextBox>(dlg, "job_name").Text = "";
                h.Click(dlg, "sendbutton_Click");
                // An empty job name only shows a message; nothing reaches the server.
                Assert.Equal(new[] { "Please enter a Job Name" }, h.Messages);
                Assert.Empty(h.Server.Jobs);

                Harness.Field<TextBox>(dlg, "job_name").Text = "Bracket job";
                h.Click(dlg, "sendbutton_Click");
                // Single returns the only job, and its key is the job id that the message and the
                // task relationships must quote.
                var job = Assert.Single(h.Server.Jobs);
                Assert.Equal("Job ID " + job.Key + " successfully created", h.Messages.Last());
                dynamic attributes = job.Value["attributes"];
                Assert.Equal("Bracket job", attributes["name"]);
                Assert.Equal("Plant A", attributes["tenantId"]);
                // There is one task per checked setup, named after it. Each task links to the job
                // by its id and names W1 as its recommended workstation.
                Assert.Equal(new[] { "Mill 10 W1", "Lathe 20 W1" }, h.Server.Tasks.Values.Select(t =>
                {
                    dynamic task = t;
                    Assert.Equal(job.Key.ToString(), task["relationships"]["jobInstruction"]["data"]["id"]);
                    return task["attributes"]["name"] + " " + task["attributes"]["taskNumber"] + " " + task["relationships"]["recommendedWorkstation"]["data"]["id"];
                }));
                // Uploads are sent without awaiting them. Six are expected: a DOCUMENT and a
                // SYSTEM_PRIMARY_IMAGE for the job and for each of the two tasks. The wait gives
                // up silently after about 5 s, leaving the assertion below to report any
                // shortfall.
                h.WaitForUploads(6);
                // Only uploads that received content count, and sorting makes the comparison
                // independent of arrival order.
                var uploads = h.Server.Uploads.Values.Where(u => u.Content != null).Select(u => u.EntityId + " " + u.FileType).OrderBy(u => u);
                var ids = new[] { job.Key }.Concat(h.Server.Tasks.Keys).ToArray();
                Assert.Equal(ids.SelectMany(id => new[] { id + " DOCUMENT", id + " SYSTEM_PRIMARY_IMAGE" }).OrderBy(u => u), uploads);

                // A second Send rewrites the sheets that the first one uploaded.
                h.Click(dlg, "sendbutton_Click");
                // Sending again creates a second job; it does not update the first.
                Assert.Equal(2, h.Server.Jobs.Count);

                // An unchecked setup is not sent.
                Harness.Field<ListView>(dlg, "setups_listview").Items[1].Checked = false;
                h.Click(dlg, "sendbutton_Click");
                // Two sends have produced four tasks so far, so Skip(4) leaves only the third
                // send's tasks, and the unchecked Lathe is absent.
                Assert.Equal(new[] { "Mill" }, h.Server.Tasks.Values.Skip(4).Select(t => (string)((dynamic)t)["attributes"]["name"]));
            }
        }

        [Fact] // F12
        public void TenantChangeRefetchesWorkstationsAndQuitDeletesTheSentJob()
        {
            using (var h = new Harness())
            {
                var dlg = h.OpenDialog();
                // Setting the tenant's text triggers a new workstation fetch, and Plant B has a
                // single workstation.
                Harness.Field<ComboBox>(dlg, "tenantList").Text = "Plant B";
                Assert.Equal(new object[] { "Mill 2" }, Harness.Field<ComboBox>(dlg, "workstationList").Items.Cast<object>());

                h.Click(dlg, "sendbutton_Click");
                int job = Assert.Single(h.Server.Jobs).Key;
                // The server stores the tenant under its own "tenant" key, separate from the
                // attributes checked in the Send test.
                Assert.Equal("Plant B", h.Server.Jobs[job]["tenant"]);
                // Cancel deletes the job sent from this dialog along with its tasks, reports the
                // deletion, and disposes the dialog.
                h.Click(dlg, "cancelbutton_Click");
                Assert.Empty(h.Server.Jobs);
                Assert.Empty(h.Server.Tasks);
                Assert.Equal("Job instructions " + job + " deleted", h.Messages.Last());
                Assert.True(dlg.IsDisposed);
            }
        }

        [Fact] // F13
        public void SaveSetupImageWritesTheSelectedSetupInTheCurrentView()
        {
            using (var h = new Harness())
            {
                var dlg = h.OpenDialog();
                // Opening the dialog has already written this image, so it is deleted to prove the
                // click writes it again.
                File.Delete(SSUtil.GetSetupImagePath("Lathe"));
                // Sets a non-default view; the save must render in it and leave it unchanged
                // afterwards.
                h.App.Document.Window.SetViewVector(0, 0, 1, 0, 1, 0);
                Harness.Field<ListView>(dlg, "setups_listview").Items[1].Selected = true;
                h.Click(dlg, "SetupImage_Click");
                Assert.True(File.Exists(SSUtil.GetSetupImagePath("Lathe")));
                Assert.Equal(new double[] { 0, 0, 1, 0, 1, 0 }, h.App.Document.Window.ViewVector);
                // Saving the image makes the selected setup the active one.
                Assert.Equal("Lathe", h.App.Document.ActiveSetup.Name);
            }
        }
    }
}
