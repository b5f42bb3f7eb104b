using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Application = System.Windows.Forms.Application;
using FactoryProduction;
using FeatureCAM;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace FusionProduction.Tests
{
    /// <summary>The stand-in host with the sample part, and the service stand-in on a free port that the add-in's address setting points at.</summary>
    public sealed class Harness : IDisposable
    {
        public readonly StandInApplication App = new StandInApplication();
        public readonly FactoryProductionServer Server;
        /// <summary>Texts of the message boxes shown while Answer ran (each is closed at once).</summary>
        public readonly List<string> Messages = new List<string>();

        public Harness()
        {
            App.Document.AddSampleSetups();
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            Server = new FactoryProductionServer(port);
            Environment.SetEnvironmentVariable("FP_BASE_URL", Server.BaseUrl);
        }

        /// <summary>Clicks the add-in's button as the host does: the dialog it opens.</summary>
        public ProjectCyreren.ProjectCyrerenDlg OpenDialog()
        {
            ProjectCyreren.FcProjectCyrerenPlugIn.Application = App;
            ProjectCyreren.FcProjectCyrerenPlugIn.FusionProduction();
            return Application.OpenForms.OfType<ProjectCyreren.ProjectCyrerenDlg>().Last();
        }

        public static T Field<T>(object form, string name) =>
            (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);

        /// <summary>Runs a handler of the dialog, closing and recording any message box it shows.</summary>
        public void Click(object form, string handler) => CloseMessageBoxes(Messages, () =>
            form.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, EventArgs.Empty }));

        public static void CloseMessageBoxes(List<string> messages, Action action)
        {
            var timer = new System.Windows.Forms.Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
                {
                    messages.Add(PWordPrompt.Tests.Windows.MessageText(box));
                    box.Close();
                }
            };
            timer.Start();
            try
            {
                action();
            }
            finally
            {
                timer.Dispose();
            }
        }

        /// <summary>Waits for the uploads the add-in sends without waiting for them.</summary>
        public void WaitForUploads(int count)
        {
            for (int i = 0; i < 100 && Server.Uploads.Values.Count(u => u.Content != null) < count; i++)
                Thread.Sleep(50);
        }

        public void Dispose()
        {
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                form.Dispose();
            Server.Dispose();
        }
    }
}
