/*
 * Converts a Component Plane to a Revit Plane; both type names are written out in full because
 * both namespaces are imported.
 */
using Autodesk.Revit.DB;


namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;

    interface IPlaneCreator
    {
        Autodesk.Revit.DB.Plane Create(Component.Plane plane);
    }
}
