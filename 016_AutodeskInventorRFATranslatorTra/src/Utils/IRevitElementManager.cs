/*
 * Links uint source ids to the Revit-side objects created for them, with a Find and Register pair
 * for each kind: reference planes, reference curves, sketch planes, family parameters, features,
 * solid bodies, assets, materials and connector elements. VirtualSketchCreator shows how callers
 * use it: Find first, treat null as not yet created, and Register after creating.
 */
using Autodesk.Revit.DB;
using AssetWrapper = Autodesk.Inventor.RFATranslator.Translate.RevitServer.RevitAPIWrapper.AssetWrapper;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    interface IRevitElementManager
    {
        ReferencePlane FindReferencePlane(uint elementId);
        void RegisterReferencePlane(uint Id, ReferencePlane referencePlane);

        void RegisterReferenceCurve(uint Id, ModelCurve referenceCurve);
        ModelCurve FindReferenceCurve(uint Id);

        SketchPlane FindSketchPlane(uint Id);
        void RegisterSketchPlane(uint Id, SketchPlane sketchPlane);

        FamilyParameter FindFamilyParameter(uint Id);
        void RegisterFamilyParameter(uint Id, FamilyParameter familyParameter);

        CombinableElement FindFeature(uint Id);
        void RegisterFeature(uint Id, CombinableElement combinableElement);

        CombinableElement FindSolidBody(uint Id);
        void RegisterSolidBody(uint Id, CombinableElement solidBody);

        AssetWrapper FindAsset(uint Id);
        void RegisterAsset(uint Id, AssetWrapper asset);

        Material FindMaterial(uint Id);
        void RegisterMaterial(uint Id, Material material);

        ConnectorElement FindConnectorElement(uint Id);
        void RegisterConnectorElement(uint Id, ConnectorElement connectorElement);
    }
}
