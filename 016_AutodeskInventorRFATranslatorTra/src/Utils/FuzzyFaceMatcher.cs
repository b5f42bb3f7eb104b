namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    using System.Collections.Generic;
    using System.Linq;

    using RFATranslator.Translate.RevitServer.Creators;
    using Translate.Component;

    using Revit = global::Autodesk.Revit.DB;

    /// <summary>
    /// Class <c>FuzzyFaceMatcher</c>.
    /// Implements the fuzzy Revit face matcher.</summary>
    internal class FuzzyFaceMatcher : RevitFaceMatcher, IRevitFaceMatcher
    {
        public FuzzyFaceMatcher(ICurveCreatorFactory curveCreatorFactory, IRevitEdgeLoopMatcher edgeLoopMatcher)
            : base(curveCreatorFactory, edgeLoopMatcher)
        { }

        /// <summary>
        /// Get the matched Revit face from specified face.
        /// </summary>
        /// <param name="face">The Inventor face.</param>
        /// <param name="revitCandidateFaces">The candidate Revit face.</param>
        /// <returns>The matched Revit face.</returns>
        public Revit.Face GetMatchedFace(IFace face, IEnumerable<Revit.Face> revitCandidateFaces)
        {
            var revitOuterLoopGenerations = GetOuterLoopGenerations(face);
            // The fuzzy result is null rather than empty when nothing matches, so the null check
            // must come before Count().
            var matchedFaces = this.GetMatchedFaces(face, revitCandidateFaces);
            if (matchedFaces == null || matchedFaces.Count() == 0)
                return null;
            // This takes the first accepted face in candidate order. In the fallback it is the
            // first of at most two tied faces.
            return matchedFaces.First();
        }

        /// <summary>
        /// Get the matched Revit faces from specified face.
        /// </summary>
        /// <param name="face">The Inventor face.</param>
        /// <param name="revitCandidateFaces">The candidate Revit faces.</param>
        /// <returns>The matched Revit faces.</returns>
        public IEnumerable<Revit.Face> GetMatchedFaces(IFace face, IEnumerable<Revit.Face> revitCandidateFaces)
        {
            var revitOuterLoopGenerations = GetOuterLoopGenerations(face);
            return this.FuzzyMatchWithOuterLoopGenerations(revitOuterLoopGenerations, revitCandidateFaces);
        }

        /// <summary>
        /// Fuzzy match outer loop generations.
        /// </summary>
        /// <param name="revitOuterLoopGenerations">The outer loop generations.</param>
        /// <param name="revitCandidateFaces">The candidate faces.</param>
        /// <returns>The matched faces or null.</returns>
        private IEnumerable<Revit.Face> FuzzyMatchWithOuterLoopGenerations(
            IEnumerable<IEnumerable<Revit.Curve>> revitOuterLoopGenerations,
            IEnumerable<Revit.Face> revitCandidateFaces)
        {
            // All generations are flattened into one list, so each Revit loop is compared against
            // every curve whatever its generation.
            var revitOuterLoopCurves = new List<Revit.Curve>();
            foreach (var revitOuterLoopGeneration in revitOuterLoopGenerations)
            {
                revitOuterLoopCurves.AddRange(revitOuterLoopGeneration);
            }

            var matchedRevitFaces = new List<Revit.Face>();

            var revitFaceMatchedLossCountMap = new Dictionary<int, List<Revit.Face>>();
            foreach (var revitFace in revitCandidateFaces)
            {
                // The lower matched percentage(> 55%) is acceptable
                int matchedEdgeCount; // the count for matched edge in matched face.
                int revitFaceEdgeCount; // the count for Revit face.
                // Faces with zero matched edges return false and are kept out of both the accepted
                // list and the fallback.
                if (MatchWithOuterLoop(revitOuterLoopCurves, revitFace, out revitFaceEdgeCount, out matchedEdgeCount))
                {
                    // If the matched percentage > 55%, accept the face.
                    if ((matchedEdgeCount * 1.0 / revitFaceEdgeCount) > 0.55)
                    {
                        matchedRevitFaces.Add(revitFace);
                    }
                    else
                    {
                        List<Revit.Face> revitFaces = null;
                        if (revitFaceMatchedLossCountMap.TryGetValue(matchedEdgeCount, out revitFaces))
                        {
                            revitFaces.Add(revitFace);
                        }
                        else
                        {
                            revitFaces = new List<Revit.Face>(){ revitFace };
                        }

                        // This stores a new list. For an existing key it writes back the same
                        // list.
                        revitFaceMatchedLossCountMap[matchedEdgeCount] = revitFaces;
                    }
                }
            }

            // If no best match found, then choose the one with highest matched edge count.
            // To avoid incorrect match, require the count of faces with highest
            // matched edge count is lower than specified.
            if ((matchedRevitFaces.Count == 0) && (revitFaceMatchedLossCountMap.Count > 0))
            {
                // The fallback runs only when no face passed the threshold. It keeps the group
                // with the highest matched-edge count.
                var revitFacesOfHigestMatchedEdgeCount = revitFaceMatchedLossCountMap[revitFaceMatchedLossCountMap.Max(pair => pair.Key)];
                // Three or more faces tied at the top count are treated as ambiguous, so none is
                // returned.
                if (revitFacesOfHigestMatchedEdgeCount.Count <= 2)
                {
                    matchedRevitFaces.AddRange(revitFacesOfHigestMatchedEdgeCount);
                }
            }

            if (matchedRevitFaces.Count < 1)
            {
                // The method returns null, not an empty sequence, when nothing is accepted.
                return null;
            }

            return matchedRevitFaces;
        }

        private bool MatchWithOuterLoop(IEnumerable<Revit.Curve> revitOuterLoopCurves, Revit.Face revitFace, out int revitFaceEdgeCount, out int matchedEdgeCount)
        {
            revitFaceEdgeCount = 0;
            matchedEdgeCount = 0;
            foreach (Revit.EdgeArray edgeLoop in revitFace.EdgeLoops)
            {
                // Every loop adds to the total, but only matched loops add to the matched count.
                revitFaceEdgeCount += edgeLoop.Size;
                var edgeCount = 0;
                if (this.EdgeLoopMatcher.IsMatchedEdgeLoop(revitOuterLoopCurves, edgeLoop, out edgeCount))
                {
                    matchedEdgeCount += edgeCount;
                }
            }

            return matchedEdgeCount > 0;
        }
    }
}
