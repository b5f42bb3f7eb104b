/*
 * Returns a Revit SketchPlane for a VirtualSketch; VirtualSketchCreator implements it.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface IVirtualSketchCreator
    {
        SketchPlane Create(VirtualSketch sketch);
    }
}
