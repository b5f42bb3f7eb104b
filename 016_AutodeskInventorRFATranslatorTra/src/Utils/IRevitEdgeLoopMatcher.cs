/*
 * Tests whether a Revit edge loop matches a set of curves; the second overload also returns,
 * through out, how many edges matched.
 */
using Autodesk.Revit.DB;
using System.Collections.Generic;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    interface IRevitEdgeLoopMatcher
    {
        bool IsMatchedEdgeLoop(IEnumerable<Curve> revitMatchingCurves, EdgeArray revitCandidateLoop);
        bool IsMatchedEdgeLoop(IEnumerable<Curve> revitMatchingCurves, EdgeArray revitCandidateLoop, out int matchedEdgeCount);
    }
}
