/*
 * Converts one sequence of ProfileEntity items into a single Revit CurveArray.
 */
using Autodesk.Revit.DB;
using System.Collections.Generic;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    using Utils;
    interface IProfilePathCreator
    {
        CurveArray Create(IEnumerable<ProfileEntity> profilePath);
    }
}
