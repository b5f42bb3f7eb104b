namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    using System.Collections.Generic;
    using System.Linq;

    using RFATranslator.Translate.RevitServer.Creators;
    using Translate.Component;

    using Revit = global::Autodesk.Revit.DB;

    /// <summary>
    /// Class <c>CommonFaceMatcher</c>.
    /// Implements the Revit common face matcher.</summary>
    /// <remarks>
    /// A common face is defined as consecutive curves.
    /// <list type="number">
    /// <item>
    /// <description>The first curve must be a curve of the curve start vertex.
    /// </description></item>
    /// <item>
    /// <description>The last curve must be a curve of the curve end vertex.
    /// </description></item>
    /// <item>
    /// <description>All the middle curves must be a common curve of
    /// next curve start and current curve end.
    /// </description></item>
    /// </list>
    /// </remarks>
    internal class CommonFaceMatcher : RevitFaceMatcher, IRevitFaceMatcher
    {
        public CommonFaceMatcher(ICurveCreatorFactory curveCreatorFactory, IRevitEdgeLoopMatcher edgeLoopMatcher)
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
            // The outer loops are built once from the face and reused for every candidate.
            var revitOuterLoopGenerations = GetOuterLoopGenerations(face);

            // This returns null when no candidate matches. SingleOrDefault throws
            // InvalidOperationException when two or more candidates match.
            return revitCandidateFaces.SingleOrDefault(
                (revitFace) => this.MatchWithOuterLoopGenerations(revitOuterLoopGenerations, revitFace));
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

            // Where is lazy, so candidates are matched only when the result is enumerated, and
            // again on each enumeration.
            return revitCandidateFaces.Where(
                (revitFace) => this.MatchWithOuterLoopGenerations(revitOuterLoopGenerations, revitFace));
        }
    }
}
