/*
 * Two overloads return a Revit SketchPlane: one from a PlanarEntity and one from a Component
 * Plane. VirtualSketchCreator uses the Plane overload.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface ISketchPlaneCreator
    {
        SketchPlane Create(PlanarEntity planarEntity);
        SketchPlane Create(Component.Plane plane);
    }
}
