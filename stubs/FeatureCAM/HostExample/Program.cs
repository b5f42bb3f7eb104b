// Host example: plays the CAM host's part for an add-in and no more. It creates the stand-in
// application (a document with two operations, the first selected, and the sample setups), makes it the running
// application, creates 001's AssemblyManager, loads the add-in DLL, connects it and runs the
// button named on the command line.
//   mono FeatureCAMHost.exe <add-in.dll> [<button>]
using System;
using System.IO;
using FeatureCAM;

namespace FeatureCAMHost
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: FeatureCAMHost.exe <add-in.dll> [<button>]");
                return 2;
            }
            var app = new StandInApplication();
            app.Document.AddOperation("Operation 1", true);
            app.Document.AddOperation("Operation 2");
            app.Document.AddSampleSetups();
            app.MakeRunning();

            string addin = Path.GetFullPath(args[0]);
            var manager = new AssemblyManager.AssemblyManager();
            if (!manager.Load(addin, Path.GetFileNameWithoutExtension(addin)))
            {
                Console.Error.WriteLine("could not load " + addin);
                return 1;
            }
            manager.OnConnect(addin, (int)tagFMAddInFlags.eAIF_ConnectUserLoad);
            foreach (var button in app.Bars.Buttons)
                Console.WriteLine("button " + button.Bar + "/" + button.Name);

            if (args.Length > 1)
            {
                if (!manager.HasFunction(addin, args[1]))
                {
                    Console.Error.WriteLine("no button " + args[1]);
                    return 1;
                }
                manager.CallFunction(addin, args[1]);
                // A modeless window the button opened keeps the host running until it is closed.
                if (System.Windows.Forms.Application.OpenForms.Count > 0)
                    System.Windows.Forms.Application.Run(System.Windows.Forms.Application.OpenForms[0]);
                foreach (var attr in app.Document.Attributes)
                    Console.WriteLine("document " + attr.Key + " = " + attr.Value);
                foreach (StandInOperation op in app.Document.AllOperations)
                    foreach (var attr in op.Attributes)
                        Console.WriteLine(op.Name + " " + attr.Key + " = " + attr.Value);
            }
            manager.OnDisConnect(addin, (int)tagFMAddInFlags.eAIF_DisConnectUserUnLoad);
            Console.WriteLine("buttons left after disconnect: " + app.Bars.Buttons.Count);
            manager.Unload(addin);
            manager.OnClose();
            return 0;
        }
    }
}
