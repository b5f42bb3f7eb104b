/*
 * Maps a Component ReferencePlane to a Revit ReferencePlane, writing out both type names because
 * both namespaces are imported.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    using Autodesk.Revit.DB;
    interface IReferencePlaneCreator
    {
        Autodesk.Revit.DB.ReferencePlane Create(Component.ReferencePlane plane);
    }
}
