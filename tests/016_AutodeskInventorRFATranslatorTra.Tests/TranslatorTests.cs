/*
 * Tests the RFA translator's creators and exporters against a Revit Application whose family
 * templates live in a temp folder. T0 runs the translator executable through InvokerExample and
 * reads the result it reports. The other translation tests take the job that InvokerExample.Job
 * builds, create a document with a creator, and export it with RFADocumentExporter or
 * IFCDocumentExporter. They then assert on the text lines of the written file. Each test instance
 * gets its own CreatorLogWriter, so error assertions see only that test's elements. The last test
 * checks which template file names RevitTemplateManager picks for a given language and display
 * unit.
 */
using System;
using System.IO;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Xunit;
using Autodesk.Inventor.RFATranslator.Invoker;
using RevitApplication = Autodesk.Revit.ApplicationServices.Application;
using RevitLanguage = Autodesk.Revit.ApplicationServices.LanguageType;
using Status = Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.RevitSharedData.RevitRunningStatus;

namespace Autodesk.Inventor.RFATranslator.Translate.Tests
{
    // The host's Product.Init refuses every caller, so T1-T4 build the stand-in application directly
    // and run the creator and exporter pair that Program picks for the job the invoker example makes.
    public class TranslatorTests
    {
        /// <summary>
        /// The folder is created once for the type; CreateDirectory returns an existing folder
        /// without failing.
        /// </summary>
        static readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "rfa-tests")).FullName;
        /// <summary>
        /// CodeBase is turned into a local path to find the translator executable beside the test
        /// assembly.
        /// </summary>
        static readonly string Here = Path.GetDirectoryName(new Uri(typeof(TranslatorTests).Assembly.CodeBase).LocalPath);
        /// <summary>
        /// xUnit builds a new instance per test, so each test gets a fresh application and log.
        /// </summary>
        readonly RevitApplication app = new RevitApplication(Path.Combine(Dir, "Family Templates"));
        readonly CreatorLogWriter log = new CreatorLogWriter();

        /// <summary>
        /// A new manager is made on each access, always English with metric display units.
        /// </summary>
        RevitTemplateManager Templates { get { return new RevitTemplateManager(app, RevitLanguage.English_USA, InventorSharedData.DisplayUnit.DisplayUnit_Metric); } }

        /// <summary>
        /// Any earlier file is deleted so stale output cannot satisfy an assertion. Text is written
        /// only when given, which leaves output paths pointing at no file.
        /// </summary>
        static string File(string name, string text = null)
        {
            string path = Path.Combine(Dir, name);
            System.IO.File.Delete(path);
            if (text != null) System.IO.File.WriteAllText(path, text);
            return path;
        }

        /// <summary>
        /// The document is created, exported as RFA, and required to report Success. The job must
        /// be RFAExportSettings, since its FilePath names the file that is read back.
        /// </summary>
        string[] Family(RevitExportSettings job, IDocumentCreator creator)
        {
            var doc = creator.Create(job);
            Status status;
            new RFADocumentExporter(app).Export(doc, job, out status);
            Assert.Equal(Status.Success, status);
            return System.IO.File.ReadAllLines(((RFAExportSettings)job).FilePath);
        }

        /// <summary>
        /// The creator takes separate settings because an IFC job may not suit it. Export goes
        /// through FamilyToRVTAdapter, which uses the templates and the shared log.
        /// </summary>
        string[] Ifc(RevitExportSettings job, RevitExportSettings creatorSettings, IDocumentCreator creator)
        {
            var doc = creator.Create(creatorSettings);
            Status status;
            new IFCDocumentExporter(new FamilyToRVTAdapter(app, Templates, log)).Export(doc, job, out status);
            Assert.Equal(Status.Success, status);
            return System.IO.File.ReadAllLines(((IFCExportSettings)job).FilePath);
        }

        [Fact]
        public void T0_ProgramReadsTheJobAndReportsTheHostsRefusalThroughSharedMemory()
        {
            // The job has an output path and no source file.
            var result = InvokerExample.Run(Path.Combine(Here, "RFATranslator.Translate.RevitServer.exe"), Here, InvokerExample.Job(File("t0.rfa"), null));

            Assert.NotNull(result);
            // The host's refusal comes back as E_RUN_FAIL, with no errors, no created objects and
            // no output file.
            Assert.Equal(Status.E_RUN_FAIL, result.RunningStatus);
            Assert.Empty(result.Errors);
            Assert.Empty(result.ObjectsFinishedCreating);
            Assert.False(System.IO.File.Exists(Path.Combine(Dir, "t0.rfa")));
        }

        [Fact]
        public void T1_NativeFeaturesFamilyListsExtrusionParameterAndPipeConnector()
        {
            // With no source file, Job returns native-features settings, which this cast relies
            // on.
            var job = (NativeFeaturesRFAExportSettings)InvokerExample.Job(File("block.rfa"), null);
            var pipe = (BIMConnector.BIMPipeConnectorDefinition)job.InventorPart.Connectors[0].Definition;
            pipe.FlowConfiguration = BIMConnector.BIMPipeFlowConfiguration.Specified;
            // A specified flow with factor 2 must show up as RBS_PIPE_FLOW_PARAM=2 on the
            // connector.
            pipe.FlowFactor = 2;
            string[] rfa = Family(job, new RFADocumentCreator(app, Templates, log));

            Assert.Empty(log.GetErrorLists());
            Assert.Contains(rfa, l => l.StartsWith("FamilyType \"Block\""));
            Assert.Contains(rfa, l => l.StartsWith("FamilyParameter \"Diameter\" Length type = 0.25 ft"));
            Assert.Contains(rfa, l => l.StartsWith("Extrusion ") && l.Contains("EXTRUSION_END_PARAM=0.5] solid faces 6"));
            // The connector's diameter is bound to the Diameter family parameter, not a fixed
            // value.
            Assert.Contains(rfa, l => l.StartsWith("ConnectorElement ") && l.Contains("CONNECTOR_DIAMETER=<Diameter>") && l.Contains("RBS_PIPE_FLOW_PARAM=2") && l.EndsWith("Pipe DomesticColdWater Round at (1, 0.5, 0.5) direction (0, 0, 1)"));
        }

        [Fact]
        public void T1_ASweepWhoseSketchFailsIsReportedAndTheRestOfTheFamilyIsMade()
        {
            var job = (NativeFeaturesRFAExportSettings)InvokerExample.Job(File("sweep.rfa"), null);
            var m = job.InventorPart.ElementManager;
            var origin = new Point { X = 0, Y = 0, Z = 0 };
            // Sketch 20 lies on the XY plane through the origin. Entity 22 belongs to it, and
            // sweep 21 uses it.
            var sketch = m.Add(new Sketch { Id = 20, Plane = new Plane { Normal = new Vector { X = 0, Y = 0, Z = 1 }, RootPoint = origin } });
            // An arc through three points on one line cannot be made.
            var arc = new Arc { StartPoint = origin, PointOnCurve = new Point { X = 1, Y = 0, Z = 0 }, EndPoint = new Point { X = 2, Y = 0, Z = 0 } };
            sketch.ReferenceEntities.Add(m.Add(new SketchEntity { Id = 22, ParentSketchId = 20, Geometry = arc }));
            job.InventorPart.Features.Add(m.Add(new Sweep { Id = 21, SketchId = 20 }));
            string[] rfa = Family(job, new RFADocumentCreator(app, Templates, log));

            // The failure is logged against sweep 21, and the rest of the part is still exported.
            Assert.Contains(log.GetErrorLists(), e => e.ElementId == 21);
            Assert.Contains(rfa, l => l.StartsWith("Extrusion "));
        }

        [Fact]
        public void T2_DerivedSubstituteFamilyImportsTheDwgAtItsPlace()
        {
            // Giving a DWG source makes Job return derived-substitute settings.
            string[] rfa = Family(InvokerExample.Job(File("valve.rfa"), File("valve.dwg", "drawing")), new DerivedSubstituteRFADocuemntCreator(app, Templates, log));

            Assert.Empty(log.GetErrorLists());
            Assert.Contains("category OST_PipeFitting omniclass 23.65.00", rfa);
            Assert.Contains(rfa, l => l.StartsWith("FamilyType \"valve\""));
            Assert.Contains(rfa, l => l.StartsWith("ImportInstance ") && l.EndsWith("valve.dwg\" at (1, 2, 0)"));
            // The import sits at (1, 2, 0), and no second copy is placed at the origin.
            Assert.DoesNotContain(rfa, l => l.StartsWith("ImportInstance ") && l.EndsWith("at (0, 0, 0)"));
            // The connector stays at the origin, pointing down Z.
            Assert.Contains(rfa, l => l.StartsWith("ConnectorElement ") && l.EndsWith("Pipe DomesticColdWater Round at (0, 0, 0) direction (0, 0, -1)"));
        }

        [Fact]
        public void T3_DerivedSubstituteIfcPlacesTheFamilyInAProject()
        {
            var job = (DerivedSubstituteIFCExportSettings)InvokerExample.Job(File("valve.ifc"), File("valve.dwg", "drawing"));
            // The RFA creator needs RFA settings, so they are built from the IFC job's data and
            // custom template name.
            var creatorSettings = new DerivedSubstituteRFAExportSettings { Data = job.Data, CustomFamilyTemplateFilenname = job.CustomFamilyTemplateFilenname };
            string[] ifc = Ifc(job, creatorSettings, new DerivedSubstituteRFADocuemntCreator(app, Templates, log));

            // The first line must describe a project document exported as IFC2x3CV2.
            Assert.StartsWith("project document", ifc[0]);
            Assert.EndsWith("IFC IFC2x3CV2", ifc[0]);
            Assert.Contains(ifc, l => l.StartsWith("FamilyInstance ") && l.Contains("type \"valve\" at (0, 0, 0)"));
            Assert.Contains(ifc, l => l.Contains("ImportInstance ") && l.EndsWith("valve.dwg\" at (1, 2, 0)"));
        }

        [Fact]
        public void T4_BuildingComponentFileToIfc()
        {
            var job = InvokerExample.Job(File("pump.ifc"), File("pump.adsk", "component"));
            // The same job serves as export and creator settings; this creator takes no template
            // manager.
            string[] ifc = Ifc(job, job, new JALRANIXDocumentCreator(app, log));

            Assert.Contains(ifc, l => l.StartsWith("Family ") && l.Contains("\"pump\""));
            Assert.Contains(ifc, l => l.Contains("ImportInstance ") && l.Contains("pump.adsk\""));
        }

        [Fact]
        public void TemplatesFollowLanguageDisplayUnitAndTemplateType()
        {
            var imperial = new RevitTemplateManager(app, RevitLanguage.English_USA, InventorSharedData.DisplayUnit.DisplayUnit_Imperial);
            var german = new RevitTemplateManager(app, RevitLanguage.German, InventorSharedData.DisplayUnit.DisplayUnit_Imperial);

            Assert.Equal(Path.Combine(app.FamilyTemplatePath, "Imperial_Generic_Model_Adaptive-ENU.rft"), imperial.GetRevitFamilyTemplate(RFAExportSettings.RevitFamilyTemplateType.AdaptiveGeneric));
            // German with Imperial display units still gives the Metric template with the DEU
            // suffix, while English_USA with Imperial gives the Imperial one.
            Assert.Equal(Path.Combine(app.FamilyTemplatePath, "Metric_Generic_Model-DEU.rft"), german.GetRevitFamilyTemplate(RFAExportSettings.RevitFamilyTemplateType.UseGenericModel));
            Assert.EndsWith("Default_M_DEU.rte", german.GetRevitProjectTemplate());
        }
    }
}
