/*
 * Produces a Revit SketchPlane for a Sketch. The type is written as Component.Sketch so that it is
 * not confused with the Revit Sketch type.
 */
using Autodesk.Revit.DB;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Inventor.RFATranslator.Translate.Component;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface ISketchCreator
    {
        SketchPlane Create(Component.Sketch sketch);
    }
}
