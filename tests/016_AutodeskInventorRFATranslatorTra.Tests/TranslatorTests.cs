using System;
using System.IO;
using System.Linq;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Xunit;
using RevitApplication = Autodesk.Revit.ApplicationServices.Application;
using RevitLanguage = Autodesk.Revit.ApplicationServices.LanguageType;

namespace Autodesk.Inventor.RFATranslator.Translate.Tests
{
    // The host's Product.Init refuses every caller, so these tests build the stand-in application
    // directly and run the creator and exporter pair that Program picks for the settings.
    public class TranslatorTests
    {
        static readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "rfa-tests-" + Guid.NewGuid().ToString("N"))).FullName;
        readonly RevitApplication app = new RevitApplication(Path.Combine(Dir, "Family Templates"));
        readonly CreatorLogWriter log = new CreatorLogWriter();
        RevitTemplateManager Templates { get { return new RevitTemplateManager(app, RevitLanguage.English_USA, InventorSharedData.DisplayUnit.DisplayUnit_Metric); } }

        static Point P(double x, double y, double z) { return new Point { X = x, Y = y, Z = z }; }
        static Vector V(double x, double y, double z) { return new Vector { X = x, Y = y, Z = z }; }
        static Line L(Point a, Point b) { return new Line { StartPoint = a, EndPoint = b }; }

        /// <summary>A 2 x 1 block extruded 0.5 up from z = 0, with a diameter parameter and a pipe connector of that diameter on its top face.</summary>
        static Part Block()
        {
            var part = new Part { SingleFamilyType = "Block" };
            var m = part.ElementManager;
            var sketch = m.Add(new Sketch { Id = 1, Plane = new Plane { Normal = V(0, 0, 1), RootPoint = P(0, 0, 0) } });
            Point a = P(0, 0, 0), b = P(2, 0, 0), c = P(2, 1, 0), d = P(0, 1, 0);
            var lines = new[] { L(a, b), L(b, c), L(c, d), L(d, a) };
            var profile = new Profile();
            for (uint i = 0; i < 4; i++)
            {
                sketch.ReferenceEntities.Add(m.Add(new SketchLine { Id = 11 + i, ParentSketchId = 1, Geometry = lines[i], StartPoint = lines[i].StartPoint, EndPoint = lines[i].EndPoint }));
                if (i == 0) profile.ProfilePaths.Add(new System.Collections.Generic.List<ProfileEntity>());
                profile.ProfilePaths[0].Add(new ProfileEntity { Geometry = lines[i], ReferencedSketchEntityId = 11 + i });
            }
            var extrusion = m.Add(new Extrusion { Id = 2, SolidBodyIds = { 3 } });
            extrusion.Definition.SketchId = sketch.Id;
            extrusion.Definition.EndOffset = 0.5;
            extrusion.Definition.Profiles.Add(profile);
            part.Features.Add(extrusion);
            m.Add(new SolidBody { Id = 3, AffectedFeaturesId = { 2 } });
            part.Parameters.Add(m.Add(new Parameter { Id = 4, Name = "Diameter", NeedExportToRevit = true, Units = Parameter.UnitsType.UT_Length, NumericalValue = 0.25 }));
            var top = new PlanarFace { Id = 5, SurfaceBodyId = 3, CreatedByFeatureId = 2, Plane = new Plane { Normal = V(0, 0, 1), RootPoint = P(0, 0, 0.5) } };
            var pipe = new BIMConnector.BIMPipeConnectorDefinition
            {
                ConnectorLocation = new BIMConnector.ReferencedConnectorLocation { FaceLocation = top, Direction = V(0, 0, 1) },
                SystemType = BIMConnector.BIMPipeSystemType.DomesticColdWater,
                DiameterParameterId = 4,
                Description = "inlet"
            };
            part.Connectors.Add(m.Add(new BIMConnector { Id = 6, DefinitionType = BIMConnector.BIMConnectorDefinitionType.Pipe, Definition = pipe }));
            return part;
        }

        [Fact]
        public void T1_NativeFeaturesFamilyListsExtrusionParameterAndPipeConnector()
        {
            var settings = new NativeFeaturesRFAExportSettings { InventorPart = Block(), FilePath = Path.Combine(Dir, "block.rfa") };
            var doc = new RFADocumentCreator(app, Templates, log).Create(settings);
            RevitSharedData.RevitRunningStatus status;
            new RFADocumentExporter(app).Export(doc, settings, out status);

            Assert.Equal(RevitSharedData.RevitRunningStatus.Success, status);
            Assert.Empty(log.GetErrorLists());
            string[] rfa = File.ReadAllLines(settings.FilePath);
            Assert.Contains(rfa, l => l.StartsWith("FamilyType \"Block\""));
            Assert.Contains(rfa, l => l.StartsWith("FamilyParameter \"Diameter\" Length type = 0.25 ft"));
            Assert.Contains(rfa, l => l.StartsWith("Extrusion ") && l.Contains("solid faces 6"));
            Assert.Contains(rfa, l => l.StartsWith("ConnectorElement ") && l.Contains("Pipe DomesticColdWater Round at (1, 0.5, 0.5) direction (0, 0, 1)"));
        }
    }
}
