// Host example: plays the 3D CAD server host. It creates 003's add-in, activates it with the
// stand-in site, runs the rule file named on the command line on a stand-in document (a drawing with
// one sheet when the document file name ends in .idw or .dwg) through the add-in's Automation object,
// prints what the rule did, and deactivates the add-in. The design project's workspace is the current folder.
using System;
using System.Diagnostics;
using System.IO;
using Autodesk.iLogic.Core;
using Autodesk.iLogic.Plugin;

namespace Inventor
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.WriteLine("usage: InventorHostExample.exe <rule file> [document file name]");
                return 2;
            }
            Trace.Listeners.Add(new ConsoleTraceListener());
            string fileName = Path.GetFullPath(args.Length > 1 ? args[1] : "Part1.ipt");
            var document = new StandInDocument(fileName);
            string extension = Path.GetExtension(fileName).ToLowerInvariant();
            if (extension == ".idw" || extension == ".dwg")
            {
                // A drawing in millimetres with one A3 sheet.
                var drawing = new StandInDrawingDocument(fileName, UnitsTypeEnum.kMillimeterLengthUnits);
                drawing.AddSheet("Sheet:1", 0, 0).Size = DrawingSheetSizeEnum.kA3DrawingSheetSize;
                document = drawing;
            }
            var addIn = new PluginServer();
            var server = new StandInServer();
            server.DesignProjectManager.ActiveDesignProject.WorkspacePath = Directory.GetCurrentDirectory();
            addIn.Activate(new StandInAddInSite(server), true);

            bool ran = ((iLogicAutomation)addIn.Automation).RunExternalRule(document, args[0]);
            Console.WriteLine("Rule " + args[0] + (ran ? " ran." : " did not run.") + " Document name: " + document.DisplayName);

            addIn.Deactivate();
            return ran ? 0 : 1;
        }
    }
}
