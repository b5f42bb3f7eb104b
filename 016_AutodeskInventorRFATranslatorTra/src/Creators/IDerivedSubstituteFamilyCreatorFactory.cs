/*
 * Seven creator getters, none taking arguments. The geometries and matrix getters do not appear on
 * IFamilyCreatorFactory; the other five appear there too.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface IDerivedSubstituteFamilyCreatorFactory
    {
        IDerivedSubstituteGeometriesCreator GetGeometriesCreator();
        IXYZCreator GetXYZCreator();
        IMatrixCreator GetMatrixCreator();
        IConnectorCreator GetConnectorCreator();
        IConnectorLinkCreator GetConnectorLinkCreator();
        IComponentDescriptionCreator GetComponentDescriptionCreator();
        IFamilyParameterCreator GetFamilyParameterCreator();
    }
}
