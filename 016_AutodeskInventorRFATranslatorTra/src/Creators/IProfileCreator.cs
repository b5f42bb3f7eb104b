/*
 * Converts a Profile into a Revit CurveArrArray, an array of curve arrays; SweepProfileCreator
 * relies on it.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;

    interface IProfileCreator
    {
        CurveArrArray Create(Profile profile);
    }
}
