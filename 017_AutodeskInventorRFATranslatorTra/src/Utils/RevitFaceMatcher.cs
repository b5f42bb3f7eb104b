using System.Linq;
using System.Collections.Generic;

using Autodesk.Revit.DB;

using IFace = Autodesk.Inventor.RFATranslator.Translate.Component.IFace;
using EdgeLoop = Autodesk.Inventor.RFATranslator.Translate.Component.EdgeLoop;
using Geometry = Autodesk.Inventor.RFATranslator.Translate.Component.Geometry;
using Creators = Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Rebuilds a source face's outer loop candidates as Revit curves and checks them against Revit
    /// faces' edge loops.
    /// </summary>
    abstract class RevitFaceMatcher
    {
        private Creators.ICurveCreatorFactory _curveCreatorFactory;
        private IRevitEdgeLoopMatcher _edgeLoopMatcher;

        protected IRevitEdgeLoopMatcher EdgeLoopMatcher
        {
            get
            {
                return _edgeLoopMatcher;
            }
        }

        protected RevitFaceMatcher(Creators.ICurveCreatorFactory curveCreatorFactory, IRevitEdgeLoopMatcher edgeLoopMatcher)
        {
            _curveCreatorFactory = curveCreatorFactory;
            _edgeLoopMatcher = edgeLoopMatcher;
        }

        /// <summary>
        /// Builds each candidate loop in full; a creator failure on any edge throws out of this
        /// method.
        /// </summary>
        protected IEnumerable<IEnumerable<Curve>> GetOuterLoopGenerations(IFace face)
        {
            List<List<Curve>> revitOuterLoopGenerations = new List<List<Curve>>();
            foreach (EdgeLoop currentLoop in face.OuterLoopGenerations)
            {
                List<Curve> revitOuterLoop = new List<Curve>();
                foreach (Geometry currentGeometry in currentLoop.Edges)
                {
                    Creators.ICurveCreator revitCurveConstructor = _curveCreatorFactory.GetCurveCreator(currentGeometry.Type);
                    revitOuterLoop.Add(revitCurveConstructor.Create(currentGeometry));
                }
                revitOuterLoopGenerations.Add(revitOuterLoop);
            }
            return revitOuterLoopGenerations;
        }

        /// <summary>
        /// A face matches if any one of the candidate loops matches it.
        /// </summary>
        protected bool MatchWithOuterLoopGenerations(IEnumerable<IEnumerable<Curve>> revitOuterLoopGenerations, Face revitFace)
        {
            foreach (IEnumerable<Curve> revitOuterLoop in revitOuterLoopGenerations)
            {
                if (MatchWithOuterLoop(revitOuterLoop, revitFace))
                {
                    return true;
                }
            }
            return false;
        }

        // Not every edge in the candidate edge loop does not have to be part in the matching curve.
        // On this way e.g. the top face of a solid with 4 arc curves can be found if only the matching curves contain the 4 lines.
        private bool MatchWithOuterLoop(IEnumerable<Curve> revitOuterLoop, Face revitFace)
        {
            // Any loop of the face may match, including inner loops, not only the outer one.
            foreach (EdgeArray revitEdgeLoop in revitFace.EdgeLoops)
            {
                if (_edgeLoopMatcher.IsMatchedEdgeLoop(revitOuterLoop, revitEdgeLoop))
                {
                    return true;
                }
            }
            return false;
        }
    }

#if SECOND_COPY // 016's CommonFaceMatcher is built; this copy stays out of the build
    class CommonFaceMatcher : RevitFaceMatcher, IRevitFaceMatcher
    {
        public CommonFaceMatcher(Creators.ICurveCreatorFactory curveCreatorFactory, IRevitEdgeLoopMatcher edgeLoopMatcher)
            : base(curveCreatorFactory, edgeLoopMatcher)
        {
        }

        public Face GetMatchedFace(IFace face, IEnumerable<Face> revitCandidateFaces)
        {
            // Curves are built once before searching, not again for each candidate face.
            IEnumerable<IEnumerable<Curve>> revitOuterLoopGenerations = this.GetOuterLoopGenerations(face);

            // SingleOrDefault returns null when no face matches and throws
            // InvalidOperationException when two or more do.
            return revitCandidateFaces.SingleOrDefault((Face revitFace)
                                                       => this.MatchWithOuterLoopGenerations(revitOuterLoopGenerations, revitFace));
        }


        public IEnumerable<Face> GetMatchedFaces(IFace face, IEnumerable<Face> revitCandidateFaces)
        {
            // Where is lazy: matching runs each time the result is enumerated, but the curves
            // built above are reused.
            IEnumerable<IEnumerable<Curve>> revitOuterLoopGenerations = this.GetOuterLoopGenerations(face);

            return revitCandidateFaces.Where((Face revitFace)
                                             => this.MatchWithOuterLoopGenerations(revitOuterLoopGenerations, revitFace));
        }
    }
#endif
}
