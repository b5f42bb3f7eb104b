using System.Collections.Generic;

using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Interface to work with Revit view.
    /// </summary>
    internal interface IRevitViewUtil
    {
        //
        // Summary:
        //     Get dimensioning view, which is parallel to specified plane.
        //
        // Parameters:
        //   revitDirection:
        //     Normal direction of plane.
        //
        // Returns:
        //     The View object, most appropriated for dimensioning plane with specified
        //     normal.
        View GetDimensioningViewByCutDirection(XYZ revitDirection);
        //
        // Summary:
        //     Gets the View, which is more suitable for dimensioning plane with given normal.
        //
        // Parameters:
        //   revitDirection:
        //     Revit direction for which most appropriate view needs to found.
        //
        // Returns:
        //     Revit View.
        View GetDimensioningViewByNormalDirection(XYZ revitDirection);
        //
        // Summary:
        //     Hides all elements in the view.
        //
        // Parameters:
        //   elements:
        //     Revit elements to hide.
        //
        //   view:
        //     Revit view on which element had been hidden.
        void HideElements(ICollection<ElementId> elements, View view);
        //
        // Summary:
        //     Hide all ReferencePlane in 3D views.
        void HideReferenceLinesIn3DViews();
    }
}
