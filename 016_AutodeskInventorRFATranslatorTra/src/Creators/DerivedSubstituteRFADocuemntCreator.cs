/*
 * Builds a Revit family document from derived-substitute data by importing a CAD file as geometry,
 * instead of rebuilding native features. It checks the settings type, picks a template (the custom
 * one, or the generic model template), deletes a leftover layers file, creates the family document
 * and registers a failures processor. A creator factory is built over that document and shared
 * helpers. In one transaction it adds the single family type and its parameters, then imports the
 * oriented geometry, connectors and the component description. The open document is returned to
 * the caller.
 */
using System;
using System.IO;
using Autodesk.Revit.DB;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class DerivedSubstituteRFADocuemntCreator : RFADocumentCreatorBase, IDocumentCreator
    {
        private Autodesk.Revit.ApplicationServices.Application _application = null;
        private IRevitTemplateManager _templateManager = null;
        private ICreatorLogWriter _logWriter = null;

        public DerivedSubstituteRFADocuemntCreator(Autodesk.Revit.ApplicationServices.Application application, IRevitTemplateManager templateManager, ICreatorLogWriter logWriter)
        {
            _application = application;
            _templateManager = templateManager;
            _logWriter = logWriter;
        }

        public Document Create(RevitExportSettings exportSettings)
        {
            // Any settings object that is not DerivedSubstituteRFAExportSettings, null included,
            // throws here before any document is created.
            var settings = exportSettings as DerivedSubstituteRFAExportSettings;
            if (settings == null)
            {
                throw new ApplicationException("Wrong export settings.");
            }
            DerivedSubstituteData substituteData = settings.Data;

            string templateFilename = settings.CustomFamilyTemplateFilenname;
            // A null or empty custom template name falls back to the generic model template from
            // the template manager.
            if (string.IsNullOrEmpty(templateFilename))
            {
                templateFilename = _templateManager.GetRevitFamilyTemplate(RFAExportSettings.RevitFamilyTemplateType.UseGenericModel);
            }

            // Runs before the family document and the geometry import exist, so that import starts
            // without the layers file for this application version.
            ClearIntermediateFiles(_application.VersionNumber);

            Document revitFamilyDoc = _application.NewFamilyDocument(templateFilename);

            FamilyManager familyMgr = revitFamilyDoc.FamilyManager;

            RevitFailuresProcessor failuresProcessor = new RevitFailuresProcessor();
            // Registered on the Revit application as a whole, before any transaction starts; the
            // same instance is handed to the creator factory.
            Autodesk.Revit.ApplicationServices.Application.RegisterFailuresProcessor(failuresProcessor);
            IRevitObjectFactory revitObjectFactory = new RevitObjectFactory(revitFamilyDoc, _application.Create);

            IRevitElementManager revitElementManager = new RevitElementManager(revitFamilyDoc);

            RevitUtils revitUtils = new RevitUtils(revitFamilyDoc);

            // Every creator from this factory works on revitFamilyDoc and shares the same element
            // manager, object factory, utils and failures processor.
            IDerivedSubstituteFamilyCreatorFactory creatorFactory = new DerivedSubstituteFamilyCreatorFactory(revitFamilyDoc, _application, substituteData.ElementManager, revitElementManager, revitObjectFactory, revitUtils, _logWriter, failuresProcessor);

            var familyTypeTransaction = revitObjectFactory.NewTransaction("Create family parameters");
            // NewType runs inside this open transaction and makes the new type the family's
            // current type before any parameter is added.
            familyTypeTransaction.Start();
            familyMgr.NewType(substituteData.SingleFamilyType);

            CreateParameters(familyMgr, creatorFactory.GetFamilyParameterCreator(), substituteData.Parameters, _logWriter);
            // A TransactionFailException on commit is caught and dropped, so the build continues
            // with geometry even when the parameter transaction failed.
            try
            {
                revitObjectFactory.CommitTransaction(familyTypeTransaction, familyTypeTransaction.GetName());
            }
            catch (TransactionFailException)
            {
            }

            // Without a component description, the default Matrix is used in place of the
            // description's Orientation.
            Matrix matrix = new Matrix();
            if (substituteData.BimComponentDescription != null)
            {
                matrix = substituteData.BimComponentDescription.Orientation;
            }
            Transform transform = creatorFactory.GetMatrixCreator().Create(matrix);
            // The CAD file at CADFilePath is placed into the family with the transform built from
            // that matrix.
            creatorFactory.GetGeometriesCreator().Create(substituteData.CADFilePath, revitFamilyDoc, transform, true);

            IConnectorCreator connectorCreator = creatorFactory.GetConnectorCreator();
            IConnectorLinkCreator connectorLinkCreator = creatorFactory.GetConnectorLinkCreator();
            // Connectors and their links are added only after the geometry exists.
            CreateConnectors(connectorCreator, substituteData.Connectors, connectorLinkCreator, substituteData.ConnectorLinks);

            if (substituteData.BimComponentDescription != null)
            {
                IComponentDescriptionCreator componentDescriptionCreator = creatorFactory.GetComponentDescriptionCreator();
                componentDescriptionCreator.Create(substituteData.BimComponentDescription, familyMgr);
            }
            return revitFamilyDoc;
        }

        /// <summary>
        /// Clears the intermediate file exportlayers-ifc-IAI.txt found under the common application data folder for the given version
        /// </summary>
        /// <param name="revitVersionNumber">Requested Revit version by the end user</param>
        private void ClearIntermediateFiles(string revitVersionNumber)
        {
            // The path is CommonApplicationData\Autodesk\Inventor
            // <VersionNumber>\exportlayers-ifc-IAI.txt, where the version comes from the Revit
            // application.
            var commonAppDataDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
            var layersFile = Path.Combine(commonAppDataDir, "Autodesk", "Inventor " + revitVersionNumber, @"exportlayers-ifc-IAI.txt");

            // A missing file does nothing, and any exception from the existence check or the
            // delete is swallowed so document creation goes on.
            try
            {
                if (File.Exists(layersFile))
                {
                    File.Delete(layersFile);
                }
            }
            catch (Exception)
            { }
        }
    }
}
