/*
 * Creates a Revit ModelCurve for a SketchEntity on the given SketchPlane; VirtualSketchCreator
 * calls it after registering the plane.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    using Utils;

    interface IReferenceCurveCreator
    {
        ModelCurve Create(SketchEntity sketchCurve, SketchPlane revitSketchPlane);
    }
}
