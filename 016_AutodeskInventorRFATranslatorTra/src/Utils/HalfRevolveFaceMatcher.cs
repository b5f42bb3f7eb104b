using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators;
using Autodesk.Revit.DB;
using PlanarFace = Autodesk.Inventor.RFATranslator.Translate.Component.PlanarFace;
using Revolution = Autodesk.Inventor.RFATranslator.Translate.Component.Revolution;
using Feature = Autodesk.Inventor.RFATranslator.Translate.Component.Feature;
using Profile = Autodesk.Inventor.RFATranslator.Translate.Component.Profile;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Implements an algorithm to match a Revit face for a half revolve feature.
    /// </summary>
    /// <remarks>
    /// A revolve feature with angle not equal to 360 degree has two planar end faces. We need an algorithm to identify 
    /// the end faces of the revolve feature from the planar faces of the whole. Faces that match the revolution
    /// profile are not taken as candidates.
    /// </remarks>
    /// <seealso cref="Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils.RevitFaceMatcher" />
    /// <seealso cref="Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils.IRevitFaceMatcher" />
    internal class HalfRevolveFaceMatcher : RevitFaceMatcher, IRevitFaceMatcher
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="HalfRevolveFaceMatcher"/> class.
        /// </summary>
        /// <param name="curveCreatorFactory">The curve creator factory.</param>
        /// <param name="edgeLoopMatcher">The edge loop matcher.</param>
        /// <param name="elementMgr">The element manager.</param>
        /// <param name="profileCreator">The profile creator.</param>
        public HalfRevolveFaceMatcher(
            ICurveCreatorFactory curveCreatorFactory,
            IRevitEdgeLoopMatcher edgeLoopMatcher,
            ElementManager elementMgr,
            IProfileCreator profileCreator)
            : base(curveCreatorFactory, edgeLoopMatcher)
        {
            _elementMgr = elementMgr;
            _profileCreator = profileCreator;
        }

        /// <summary>
        /// Finds the matched face for the specified Inventor face.
        /// </summary>
        /// <param name="face">The Inventor face.</param>
        /// <param name="revitCandidateFaces">The candidate faces.</param>
        /// <returns>Returns the Revit face that matches with the given face.</returns>
        public Face GetMatchedFace(IFace face, IEnumerable<Face> revitCandidateFaces)
        {
            // Only a planar face can be an end face of a partial revolve, so any other face type
            // gives null rather than an exception.
            PlanarFace planarFace = face as PlanarFace;
            if (null == planarFace)
            {
                return null;
            }

            return GetMatchedFace(planarFace, revitCandidateFaces);
        }

        /// <summary>
        /// Finds the matched faces for the specified IFace.  When mapping faces try to find ones that match a Revit
        /// Face's edges exactly.
        /// </summary>
        /// <param name="face">The technology neutral face to find matches for.</param>
        /// <param name="revitCandidateFaces">The candidate Revit Faces to match.</param>
        /// <returns>Returns the matched Faces if found, otherwise returns null.</returns>
        public IEnumerable<Face> GetMatchedFaces(IFace face, IEnumerable<Face> revitCandidateFaces)
        {
            // This matcher resolves one face only; callers that need several matches must use a
            // different matcher.
            throw new System.NotSupportedException("not supported for this kind of matcher");
        }

        /// <summary>
        /// Gets the matched face.
        /// </summary>
        /// <param name="planarFace">Inventor planar face.</param>
        /// <param name="revitCandidateFaces">The Revit candidate faces.</param>
        /// <remarks>Return the first revit face that can match with the given Inventor planar face.</remarks>
        /// <returns>Returns the first Revit face that can match with the Inventor planar face.</returns>
        public Face GetMatchedFace(PlanarFace planarFace, IEnumerable<Face> revitCandidateFaces)
        {
            // The outer loop generations are built once and reused for every candidate face.
            var revitOuterLoopGenerations = GetOuterLoopGenerations(planarFace);
            // Where is lazy, so the profile check runs only on faces whose outer loops already
            // match. SingleOrDefault gives null when no face survives and throws
            // InvalidOperationException when two or more do.
            return revitCandidateFaces.Where(revitFace => MatchWithOuterLoopGenerations(revitOuterLoopGenerations, revitFace))
                                      .Where(revitFace => IsNotRevolutionProfileFace(planarFace, revitFace))
                                      .SingleOrDefault();
        }

        private bool IsNotRevolutionProfileFace(PlanarFace planarFace, Face revitFace)
        {
            // The revolution and its profile curves are looked up again for each candidate that
            // reaches this check.
            var revolution = GetRevolutionByFace(planarFace);

            var revolutionProfileCurve = GetRevolutionProfileCurve(revolution.Profiles);
            // A new strict matcher is used here instead of the injected one, so a face is dropped
            // only when a loop matches the profile curves exactly.
            IRevitEdgeLoopMatcher matcher = new StrictEdgeLoopMatcher();
            // One matching loop is enough to reject the face, even if its other loops differ.
            foreach (EdgeArray loop in revitFace.EdgeLoops)
            {
                if (matcher.IsMatchedEdgeLoop(revolutionProfileCurve, loop))
                {
                    return false;
                }
            }
            return true;
        }

        private Revolution GetRevolutionByFace(PlanarFace planarFace)
        {
            Object createdBy = _elementMgr.FindElement(planarFace.CreatedByFeatureId);
            Feature createdByFeature = createdBy as Feature;
            // A face must come from a revolution feature; any other feature type raises
            // ApplicationException.
            if (Feature.FeatureType.Revolution != createdByFeature.Type)
            {
                throw new System.ApplicationException("HalfRevolveFaceMatcher.GetRevolutionByFace");
            }
            return createdByFeature as Revolution;
        }

        /// <summary>
        /// The curves of all profiles are flattened into one list, in profile order. No profiles
        /// gives an empty list, which no loop can match.
        /// </summary>
        private IEnumerable<Curve> GetRevolutionProfileCurve(IEnumerable<Profile> revolutionProfiles)
        {
            var curves = new List<Curve>();
            foreach (var value in revolutionProfiles)
            {
                var profileCurveArrayArray = _profileCreator.Create(value);
                foreach (CurveArray crvArr in profileCurveArrayArray)
                {
                    foreach (Curve crv in crvArr)
                    {
                        curves.Add(crv);
                    }
                }
            }
            return curves;
        }

        private ElementManager _elementMgr;
        private IProfileCreator _profileCreator;
    }
}
