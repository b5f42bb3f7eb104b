// Invoker example (stand-in for the host side of the hand-over): writes a job into shared memory,
// starts the translator program with the memory id and the host DLL folder, waits, and prints the
// status, errors and finished objects that the program wrote back.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory;

namespace Autodesk.Inventor.RFATranslator.Invoker
{
    public static class InvokerExample
    {
        static int Main(string[] args)
        {
            if (args.Length < 3)
            {
                Console.WriteLine("Usage: RFATranslator.Invoker.exe <translator exe> <host DLL folder> <output .rfa|.ifc> [<input .dwg or building-component file>]");
                return 2;
            }
            RevitSharedData result = Run(args[0], args[1], Job(Path.GetFullPath(args[2]), args.Length > 3 ? Path.GetFullPath(args[3]) : null));
            if (result == null)
            {
                Console.WriteLine("No result came back.");
                return 1;
            }
            Console.WriteLine("Status: " + result.RunningStatus);
            foreach (var error in result.Errors) Console.WriteLine("Error: " + error);
            Console.WriteLine("Finished objects: " + string.Join(", ", result.ObjectsFinishedCreating));
            return 0;
        }

        /// <summary>Hands the job to the program through shared memory and reads its result back.</summary>
        public static RevitSharedData Run(string translatorExe, string hostFolder, RevitExportSettings job)
        {
            string id = Guid.NewGuid().ToString("N");
            var shareMemory = new MemoryMapShare(id);
            try
            {
                shareMemory.WriteData(MemoryMapShare.SegmentIndex.InvokerWrite, new InventorSharedData
                {
                    InventorApplicationName = "Invoker example",
                    InventorDisplayVersion = "1.0",
                    InventorLanguageType = InventorSharedData.LanguageType.enu,
                    InventorDisplayUnit = InventorSharedData.DisplayUnit.DisplayUnit_Metric,
                    ExportSettings = job
                });
                using (var process = Process.Start(new ProcessStartInfo(Path.GetFullPath(translatorExe), id + " \"" + Path.GetFullPath(hostFolder) + "\"") { UseShellExecute = false }))
                    process.WaitForExit();
                RevitSharedData result;
                return shareMemory.ReadData(MemoryMapShare.SegmentIndex.RevitWrite, out result) ? result : null;
            }
            finally
            {
                File.Delete(shareMemory.FilePath);
            }
        }

        /// <summary>
        /// The job for an output file: .rfa alone gives the sample block from native features, .rfa or
        /// .ifc with a .dwg gives a derived-substitute family, .ifc with another file converts that
        /// building-component file.
        /// </summary>
        public static RevitExportSettings Job(string output, string input)
        {
            bool ifc = output.EndsWith(".ifc", StringComparison.OrdinalIgnoreCase);
            bool dwg = input != null && input.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase);
            if (!ifc && !dwg)
                return new NativeFeaturesRFAExportSettings { InventorPart = Block(), FilePath = output };
            if (!ifc)
                return new DerivedSubstituteRFAExportSettings { Data = Substitute(input), FilePath = output };
            if (dwg)
                return new DerivedSubstituteIFCExportSettings { Data = Substitute(input), FilePath = output };
            return new ADSKIFCExportSettings { JALRANIXFilename = input, FilePath = output };
        }

        static Point P(double x, double y, double z) { return new Point { X = x, Y = y, Z = z }; }
        static Vector V(double x, double y, double z) { return new Vector { X = x, Y = y, Z = z }; }

        static Parameter Diameter(ElementManager m) { return m.Add(new Parameter { Id = 4, Name = "Diameter", NeedExportToRevit = true, Units = Parameter.UnitsType.UT_Length, NumericalValue = 0.25 }); }

        static BIMConnector Pipe(ElementManager m, BIMConnector.ConnectorLocation location)
        {
            var definition = new BIMConnector.BIMPipeConnectorDefinition { ConnectorLocation = location, SystemType = BIMConnector.BIMPipeSystemType.DomesticColdWater, DiameterParameterId = 4, Description = "inlet" };
            return m.Add(new BIMConnector { Id = 6, DefinitionType = BIMConnector.BIMConnectorDefinitionType.Pipe, Definition = definition });
        }

        /// <summary>
        /// A 2 x 1 block extruded 0.5 up from its sketch at z = 0, with a diameter parameter and a pipe
        /// connector of that diameter on its top face.
        /// </summary>
        public static Part Block()
        {
            var part = new Part { SingleFamilyType = "Block" };
            var m = part.ElementManager;
            var sketch = m.Add(new Sketch { Id = 1, Plane = new Plane { Normal = V(0, 0, 1), RootPoint = P(0, 0, 0) } });
            var corners = new[] { P(0, 0, 0), P(2, 0, 0), P(2, 1, 0), P(0, 1, 0) };
            var path = new List<ProfileEntity>();
            for (uint i = 0; i < 4; i++)
            {
                var line = new Line { StartPoint = corners[i], EndPoint = corners[(i + 1) % 4] };
                sketch.ReferenceEntities.Add(m.Add(new SketchLine { Id = 11 + i, ParentSketchId = sketch.Id, Geometry = line, StartPoint = line.StartPoint, EndPoint = line.EndPoint }));
                path.Add(new ProfileEntity { Geometry = line, ReferencedSketchEntityId = 11 + i });
            }
            var extrusion = m.Add(new Extrusion { Id = 2, SolidBodyIds = { 3 } });
            extrusion.Definition.SketchId = sketch.Id;
            extrusion.Definition.EndOffset = 0.5;
            extrusion.Definition.Profiles.Add(new Profile { ProfilePaths = { path } });
            part.Features.Add(extrusion);
            m.Add(new SolidBody { Id = 3, AffectedFeaturesId = { extrusion.Id } });
            part.Parameters.Add(Diameter(m));
            var top = m.Add(new PlanarFace { Id = 5, SurfaceBodyId = 3, CreatedByFeatureId = extrusion.Id, Plane = new Plane { Normal = V(0, 0, 1), RootPoint = P(0, 0, 0.5) } });
            part.Connectors.Add(Pipe(m, new BIMConnector.ReferencedConnectorLocation { FaceLocation = top, Direction = V(0, 0, 1) }));
            return part;
        }

        /// <summary>A derived substitute of a CAD file: placed at (1, 2, 0), with a pipe connector at its origin.</summary>
        public static DerivedSubstituteData Substitute(string cadFile)
        {
            var data = new DerivedSubstituteData { SingleFamilyType = Path.GetFileNameWithoutExtension(cadFile), CADFilePath = cadFile };
            var m = data.ElementManager;
            data.Parameters.Add(Diameter(m));
            data.Connectors.Add(Pipe(m, new BIMConnector.AbsoluteConnectorLocation { Origin = P(0, 0, 0), Direction = V(0, 0, -1) }));
            data.BimComponentDescription = m.Add(new BIMComponentDescription { Id = 7, RevitCategory = "Pipe Fittings", OmniClass = "23.65.00" });
            data.BimComponentDescription.Orientation.Translation = V(1, 2, 0);
            return data;
        }
    }
}
