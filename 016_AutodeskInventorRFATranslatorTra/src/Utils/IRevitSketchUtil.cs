using System.Collections.Generic;

using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Interface for getting curves from Revit sketch.
    /// </summary>
    internal interface IRevitSketchUtil
    {
        //
        // Summary:
        //     Gets sketch curves from Revit.
        //
        // Parameters:
        //   revitSketch:
        //     Revit sketch object from which geometry curves will be extracted.
        //
        // Returns:
        //     Collection of Revit geometry curves.
        IEnumerable<Curve> GetSketchCurves(Sketch revitSketch);
        //
        // Summary:
        //     Gets 3D path curves from Revit.
        //
        // Parameters:
        //   revitPath:
        //     Revit 3D path object from which geometry curves will be extracted.
        //
        // Returns:
        //     Collection of Revit geometry curves.
        IEnumerable<Curve> GetPath3dCurves(Path3d revitPath);
    }
}
