/*
 * Builds a Revit family document from a native Inventor part by recreating its features. It picks
 * the template from the settings, creates the document, registers a failures processor and builds
 * a creator factory over shared helpers. It then creates origin entities, adds the single family
 * type and parameters in one transaction, and builds each feature with its solid bodies.
 * Connectors, component description and appearances follow, and reference lines are hidden in 3D
 * views last. One feature failing does not stop the others.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using System;
    using Autodesk.Revit.DB;
    using Autodesk.Revit.ApplicationServices;
    using Component;
    using Utils;

    internal class RFADocumentCreator : RFADocumentCreatorBase, IDocumentCreator
    {
        private Autodesk.Revit.ApplicationServices.Application _application = null;
        private IRevitTemplateManager _templateManager = null;
        private ICreatorLogWriter _logWriter = null;

        public RFADocumentCreator(Autodesk.Revit.ApplicationServices.Application application, IRevitTemplateManager templateManager, ICreatorLogWriter logWriter)
        {
            _application = application;
            _templateManager = templateManager;
            _logWriter = logWriter;
        }

        public Document Create(RevitExportSettings exportSettings)
        {
            // Only NativeFeaturesRFAExportSettings is accepted; any other type, or null, throws
            // before a document is made.
            var settings = exportSettings as NativeFeaturesRFAExportSettings;
            if (settings == null)
            {
                throw new ApplicationException("Wrong export settings.");
            }
            Component.Part part = settings.InventorPart;
            // The template type in the settings chooses the template file, and the same type is
            // later passed to each feature creator.
            string templateFileName = _templateManager.GetRevitFamilyTemplate(settings.FamilyTemplateType);
            Document revitFamilyDoc = _application.NewFamilyDocument(templateFileName);
            FamilyManager familyMgr = revitFamilyDoc.FamilyManager;

            RevitFailuresProcessor failuresProcessor = new RevitFailuresProcessor();
            Autodesk.Revit.ApplicationServices.Application.RegisterFailuresProcessor(failuresProcessor);

            IRevitObjectFactory revitObjectFactory = new RevitObjectFactory(revitFamilyDoc, _application.Create);
            RevitUtils revitUtils = new RevitUtils(revitFamilyDoc);

            IRevitElementManager revitElementManager = new RevitElementManager(revitFamilyDoc);

            IFamilyCreatorFactory creatorFactory = new FamilyCreatorFactory(revitFamilyDoc, _application, part.ElementManager, revitElementManager, revitObjectFactory, revitUtils, _logWriter, failuresProcessor);
            IOriginEntitiesCreator originEntitiesCreator = creatorFactory.GetOriginEntitiesCreator();
            // Origin entities are created before the parameter transaction and before any feature.
            originEntitiesCreator.Create(part.OriginEntities);

            var familyTypeTransaction = revitObjectFactory.NewTransaction("Create family parameters");
            // NewType runs inside the open transaction and makes the type current before
            // parameters are added.
            familyTypeTransaction.Start();
            familyMgr.NewType(part.SingleFamilyType);

            CreateParameters(familyMgr, creatorFactory.GetFamilyParameterCreator(), part.Parameters, _logWriter);
            // A failed commit is swallowed, and feature creation continues.
            try
            {
                revitObjectFactory.CommitTransaction(familyTypeTransaction, familyTypeTransaction.GetName());
            }
            catch (TransactionFailException)
            {
            }

            // Features are built in list order.
            foreach (Feature feature in part.Features)
            {
                try
                {
                    // The creator is chosen by both the feature type and the family template type.
                    CombinableElement element = creatorFactory.GetFeatureCreator(feature.Type,settings.FamilyTemplateType).Create(feature);
                    // The created element is registered under the feature id in
                    // revitElementManager, the same manager the factory holds.
                    revitElementManager.RegisterFeature(feature.Id, element);
                    ISolidBodyCreator solidBodyCreator = creatorFactory.GetSolidBodyCreator();
                    // Each solid body id of the feature goes to the solid body creator together
                    // with the feature's element.
                    foreach (var sbId in feature.SolidBodyIds)
                    {
                        solidBodyCreator.Create(sbId, element);
                    }
                }
                catch (FeatureCreatorException)
                {
                }
                catch (SolidBodyCreatorException)
                {
                }
            }
            IConnectorCreator connectorCreator = creatorFactory.GetConnectorCreator();
            IConnectorLinkCreator connectorLinkCreator = creatorFactory.GetConnectorLinkCreator();
            CreateConnectors(connectorCreator, part.Connectors, connectorLinkCreator, part.ConnectorLinks);

            // The component description and appearances are optional, and each is applied only
            // when present.
            if (part.BIMComponentDescription != null)
            {
                IComponentDescriptionCreator componentDescriptionCreator = creatorFactory.GetComponentDescriptionCreator();
                componentDescriptionCreator.Create(part.BIMComponentDescription, familyMgr);
            }

            if (part.AppearancesData != null)
            {
                IAppearancesCreator appearancesCreator = creatorFactory.GetAppearancesCreator();
                appearancesCreator.Create(part.AppearancesData);
            }
            // Runs after every element has been created, so reference lines made by earlier steps
            // are covered.
            revitUtils.HideReferenceLinesIn3DViews();
            return revitFamilyDoc;
        }
    }
}
