/*
 * Two overloads build a Revit XYZ: one from a Point and one from a Vector.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface IXYZCreator
    {
        XYZ Create(Point point);
        XYZ Create(Vector vector);
    }
}
