/*
 * Extends IFaceCreator with an overload that takes a Revit PlanarFace directly.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;

    interface IPlanarFaceCreator : IFaceCreator
    {
        Face Create(PlanarFace planarFace);
    }
}
