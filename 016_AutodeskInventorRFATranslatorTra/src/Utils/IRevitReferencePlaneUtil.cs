using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Interface to work with reference plane, avoiding creation of duplicate of origin planes.
    /// </summary>
    internal interface IRevitReferencePlaneUtil
    {
        //
        // Summary:
        //     Gets Revit origin representing reference plane with specified by normal.
        //
        // Parameters:
        //   normal:
        //     Vector, representing normal of plane as Revit XYZ instance.
        //
        // Returns:
        //     Revit origin representing reference reference plane
        ReferencePlane GetOriginReferencePlane(XYZ normal);
    }
}
