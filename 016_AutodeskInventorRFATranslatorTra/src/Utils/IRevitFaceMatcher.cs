/*
 * Finds which Revit candidate faces match an IFace: GetMatchedFace returns one face, and
 * GetMatchedFaces may return several.
 */
using System.Collections.Generic;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    using Component;
    interface IRevitFaceMatcher
    {
        Face GetMatchedFace(IFace face, IEnumerable<Face> revitCandidateFaces);
        IEnumerable<Face> GetMatchedFaces(IFace face, IEnumerable<Face> revitCandidateFaces);
    }
}
