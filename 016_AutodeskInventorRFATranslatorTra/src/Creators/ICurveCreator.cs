/*
 * Maps one Component Geometry to a Revit Curve.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface ICurveCreator
    {
        Curve Create(Geometry curveGeometry);
    }
}
