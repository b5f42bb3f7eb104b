/*
 * Applies a BIMComponentDescription through a Revit FamilyManager that the caller supplies;
 * nothing is returned.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Autodesk.Revit.DB;
    using Component;

    interface IComponentDescriptionCreator
    {
        void Create(BIMComponentDescription bimComponentDescription, FamilyManager familyMgr);
    }
}
