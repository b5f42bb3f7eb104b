/*
 * Hands out the creators used to build a family. GetFeatureCreator is the only getter that takes
 * arguments: it chooses by both the feature type and the Revit family template type, so the same
 * feature type may get a different creator for each template. Every other getter takes no
 * arguments. The alias makes Feature mean the Component type even though the Revit namespace is
 * also imported.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Revit.DB;


namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Feature = Component.Feature;
    interface IFamilyCreatorFactory
    {
        IFamilyParameterCreator GetFamilyParameterCreator();
        IFeatureCreator GetFeatureCreator(Feature.FeatureType featureType, RFAExportSettings.RevitFamilyTemplateType templateType);
        ISolidBodyCreator GetSolidBodyCreator();
        IReferencePlaneCreator GetReferencePlaneCreator();
        IXYZCreator GetXYZCreator();
        IOriginEntitiesCreator GetOriginEntitiesCreator();
        IConnectorCreator GetConnectorCreator();
        IConnectorLinkCreator GetConnectorLinkCreator();
        IComponentDescriptionCreator GetComponentDescriptionCreator();
        IAppearancesCreator GetAppearancesCreator();
        IFamilyAppearanceCreator GetFamilyAppearanceCreator();
        IBodyAppearanceCreator GetBodyAppearanceCreator();
        IFeatureAppearanceCreator GetFeatureAppearanceCreator();
        IFaceAppearanceCreator GetFaceAppearanceCreator();
    }
}
