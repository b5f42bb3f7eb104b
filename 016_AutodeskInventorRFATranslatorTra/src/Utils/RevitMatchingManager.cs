/*
 * Finds the Revit faces and edges that correspond to translated component faces and edges, so
 * later steps can refer to geometry on the Revit solids. For a face, it looks up the Revit solid
 * registered under the face's SurfaceBodyId and reads its geometry with references computed. It
 * then narrows each solid's faces with a cheap filter chosen by the face's runtime type: plane,
 * cylinder, cone, revolved face, or generic. If more than one candidate is left, it hands them to
 * a face matcher that compares edge loops, with the matcher picked from the face kind and, for
 * planar faces, the feature that created it. Any exception on these public paths ends in a null
 * result instead of propagating.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators;
using Autodesk.Revit.DB;
using Curve = Autodesk.Revit.DB.Curve;
using CylindricalFace = Autodesk.Inventor.RFATranslator.Translate.Component.CylindricalFace;
using ConicalFace = Autodesk.Inventor.RFATranslator.Translate.Component.ConicalFace;
using RevolvedFace = Autodesk.Inventor.RFATranslator.Translate.Component.RevolvedFace;
using Point = Autodesk.Inventor.RFATranslator.Translate.Component.Point;
using Face = Autodesk.Revit.DB.Face;
using PlanarFace = Autodesk.Inventor.RFATranslator.Translate.Component.PlanarFace;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    class RevitMatchingManager : IRevitMatchingManager
    {
        /// <summary>
        /// Component-side element lookup, used to find the feature that created a planar face.
        /// </summary>
        private ElementManager _elementMgr;
        /// <summary>
        /// Id-to-Revit-object lookup, used here only to find solid bodies.
        /// </summary>
        private IRevitElementManager _revitElementMgr;
        private IRevitObjectFactory _revitObjectFactory;
        private ICurveCreatorFactory _curveCreatorFactory;
        private IProfileCreator _profileCreator;

        public RevitMatchingManager(ElementManager elementMgr, IRevitElementManager revitElementMgr,
            IRevitObjectFactory revitObjectFactory, ICurveCreatorFactory curveCreatorFactory, IProfileCreator profileCreator)
        {
            _elementMgr = elementMgr;
            _revitElementMgr = revitElementMgr;
            _revitObjectFactory = revitObjectFactory;
            _curveCreatorFactory = curveCreatorFactory;
            _profileCreator = profileCreator;
        }

        /// <summary>
        /// Convenience overload for callers that do not need the solid element.
        /// </summary>
        public Face GetMatchedFace(IFace face)
        {
            CombinableElement revitSolidElement;
            return GetMatchedFace(face, out revitSolidElement);
        }

        public Face GetMatchedFace(IFace face, out CombinableElement revitSolidElement)
        {
            // Set before the try so the out parameter is assigned even when an exception is
            // swallowed.
            revitSolidElement = null;
            try
            {
                revitSolidElement = _revitElementMgr.FindSolidBody(face.SurfaceBodyId);
                if (revitSolidElement == null)
                {
                    return null;
                }

                var revitFaceMatcher = GetRevitFaceMatcher(face);

                var options = _revitObjectFactory.NewOptions();
                // ComputeReferences makes the returned faces carry Reference objects, so a matched
                // face can later be referenced by other Revit elements.
                options.ComputeReferences = true;
                foreach (GeometryObject geometryObj in revitSolidElement.get_Geometry(options))
                {
                    Solid solid = geometryObj as Solid;
                    if (solid != null)
                    {
                        var candidateFaces = GetQuickFilteredFaces(face, solid.Faces);
                        // A single survivor of the quick filter is taken as the match without
                        // running the more expensive loop matcher. With zero candidates the
                        // matcher still runs, on an empty set.
                        if (candidateFaces.Count() == 1)
                        {
                            return candidateFaces.First();
                        }

                        // The first solid yielding a match wins; later solids in the element's
                        // geometry are not searched.
                        var matchedFace = revitFaceMatcher.GetMatchedFace(face, candidateFaces);
                        if (null != matchedFace)
                        {
                            return matchedFace;
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            return null;
        }

        /// <summary>
        /// Like GetMatchedFace but collects every match from every solid, always using the fuzzy
        /// matcher.
        /// </summary>
        public IEnumerable<Face> GetMatchedFaces(IFace face, out CombinableElement revitSolidElement)
        {
            revitSolidElement = null;
            try
            {
                revitSolidElement = _revitElementMgr.FindSolidBody(face.SurfaceBodyId);
                if (revitSolidElement == null)
                {
                    return null;
                }

                var revitFaceMatcher = GetFuzzyRevitFaceMatcher(face);

                var matchedFaces = new List<Face>();
                var options = _revitObjectFactory.NewOptions();
                options.ComputeReferences = true;
                foreach (GeometryObject geometryObj in revitSolidElement.get_Geometry(options))
                {
                    Solid solid = geometryObj as Solid;
                    if (solid != null)
                    {
                        var candidateFaces = GetQuickFilteredFaces(face, solid.Faces);
                        if (candidateFaces != null && candidateFaces.Any())
                        {
                            // A single candidate is accepted directly. With several, only those
                            // the fuzzy matcher returns are kept.
                            if (candidateFaces.Count() == 1)
                            {
                                matchedFaces.AddRange(candidateFaces);
                            }
                            else
                            {
                                var matchedFace = revitFaceMatcher.GetMatchedFaces(face, candidateFaces);
                                if (matchedFace != null && matchedFace.Any())
                                {
                                    matchedFaces.AddRange(matchedFace);
                                }
                            }
                        }
                    }
                }

                // Returns null rather than an empty list when nothing matched, so callers test for
                // null only.
                return matchedFaces.Any() ? matchedFaces : null;
            }
            catch (Exception)
            {
            }

            return null;
        }

        /// <summary>
        /// Finds the edge of a Revit planar face whose curve coincides with, or contains, the given
        /// edge geometry.
        /// </summary>
        public Edge GetMatchedEdgeOnPlanarFace(Geometry edgeGeometry, Autodesk.Revit.DB.PlanarFace revitPlanarFace)
        {
            try
            {
                var curveCreator = _curveCreatorFactory.GetCurveCreator(edgeGeometry.Type);
                // The component geometry becomes a Revit curve so it can be compared with Revit's
                // Curve.Intersect.
                var revitCurve = curveCreator.Create(edgeGeometry);

                foreach (EdgeArray edgeArray in revitPlanarFace.EdgeLoops)
                {
                    foreach (Edge edge in edgeArray)
                    {
                        var result = revitCurve.Intersect(edge.AsCurve());
                        // Equal or Subset means the two curves overlap instead of merely crossing;
                        // the first such edge in loop order is returned.
                        if (result == SetComparisonResult.Equal || result == SetComparisonResult.Subset)
                        {
                            return edge;
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            return null;
        }

        /// <summary>
        /// The dynamic parameter makes the call below pick the GetQuickFilteredFacesActual overload
        /// from the face's runtime type. A face of a type with no overload raises
        /// RuntimeBinderException, rethrown as NotSupportedException, which the public callers
        /// catch and turn into null.
        /// </summary>
        private IEnumerable<Face> GetQuickFilteredFaces(dynamic face, FaceArray revitCandidateFaces)
        {
            try
            {
                return GetQuickFilteredFacesActual(face, revitCandidateFaces);
            }
            catch (Microsoft.CSharp.RuntimeBinder.RuntimeBinderException ex)
            {
                throw new NotSupportedException("Not supported input face!", ex);
            }
        }

        /// <summary>
        /// Keeps Revit planar faces lying in the same plane as the input face.
        /// </summary>
        private IEnumerable<Face> GetQuickFilteredFacesActual(PlanarFace face, FaceArray revitCandidateFaces)
        {
            var candidateFaces = new List<Face>();
            foreach (Face revitFace in revitCandidateFaces)
            {
                var revitPlanarFace = revitFace as Autodesk.Revit.DB.PlanarFace;
                if (null == revitPlanarFace)
                {
                    continue;
                }

                var revitNormal = RevitAPIWrapper.NormalOfPlanarFace(revitPlanarFace);
                // Normals must be parallel; non-planar Revit faces were already skipped above.
                if (!new Vector(){X = revitNormal.X, Y = revitNormal.Y, Z = revitNormal.Z}.IsParallelTo(face.Plane.Normal))
                {
                    continue;
                }

                // Coplanarity test: the vector from the Revit face origin to the input plane's
                // root point must be perpendicular to the normal. Example: normal (0,0,1), root
                // (0,0,5); origin (3,4,5) gives (-3,-4,0), dot 0, so kept. Origin (3,4,6) gives
                // dot -1, so rejected.
                if (! new Point(){X=revitPlanarFace.Origin.X,Y = revitPlanarFace.Origin.Y,Z = revitPlanarFace.Origin.Z}.VectorTo(face.Plane.RootPoint).DotProduct(face.Plane.Normal).IsZero())
                {
                    continue;
                }
                candidateFaces.Add(revitFace);
            }

            return candidateFaces;
        }

        /// <summary>
        /// Keeps Revit cylinders with the same radius and the same axis line as the input cylinder.
        /// </summary>
        private IEnumerable<Face> GetQuickFilteredFacesActual(CylindricalFace cylindricalFace, FaceArray revitCandidateFaces)
        {
            var cylinder = cylindricalFace.Geometry as Cylinder;
            var candidateFaces = new List<Face>();
            foreach (Face revitFace in revitCandidateFaces)
            {
                var revitCylindricalFace = revitFace as Autodesk.Revit.DB.CylindricalFace;
                if (null == revitCylindricalFace)
                {
                    continue;
                }

                // get_Radius(0) is a radius vector, so its length is what is compared with the
                // scalar radius.
                var radius = revitCylindricalFace.get_Radius(0);
                if (!new Vector(){X = radius.X,Y = radius.Y,Z = radius.Z}.Length().IsAlmostEqualTo(cylinder.Radius))
                {
                    continue;
                }

                var axis = revitCylindricalFace.Axis;
                if (!new Vector(){ X = axis.X,Y = axis.Y,Z = axis.Z}.IsParallelTo(cylinder.Axis))
                {
                    continue;
                }

                var origin = revitCylindricalFace.Origin;
                var originPoint = new Point() {X = origin.X, Y = origin.Y,Z = origin.Z};
                // The origins lie on one axis line if they coincide or the vector between them is
                // parallel to the axis. Example: axis (0,0,1), origins (1,1,0) and (1,1,7) give
                // (0,0,7), so kept. The coincidence test comes first because a zero vector would
                // fail the parallel test.
                if (!originPoint.IsEqualTo(cylinder.Origin) && !originPoint.VectorTo(cylinder.Origin).IsParallelTo(cylinder.Axis))
                {
                    continue;
                }

                candidateFaces.Add(revitFace);
            }

            return candidateFaces;
        }

        /// <summary>
        /// Same test as for cylinders, plus an equal half angle.
        /// </summary>
        private IEnumerable<Face> GetQuickFilteredFacesActual(ConicalFace conicalFace, FaceArray revitCandidateFaces)
        {
            var cone = conicalFace.Geometry as Cone;
            List<Face> candidateFaces = new List<Face>();
            foreach (Face revitFace in revitCandidateFaces)
            {
                var revitConicalFace = revitFace as Autodesk.Revit.DB.ConicalFace;
                if (null == revitConicalFace)
                {
                    continue;
                }

                // Half angle is checked first, before any vector is built.
                if (!revitConicalFace.HalfAngle.IsAlmostEqualTo(cone.HalfAngle))
                {
                    continue;
                }

                var radius = revitConicalFace.get_Radius(0);
                if (!new Vector() { X = radius.X, Y = radius.Y, Z = radius.Z }.Length().IsAlmostEqualTo(cone.Radius))
                {
                    continue;
                }

                var axis = revitConicalFace.Axis;
                if (!new Vector() { X = axis.X, Y = axis.Y, Z = axis.Z }.IsParallelTo(cone.Axis))
                {
                    continue;
                }

                var origin = revitConicalFace.Origin;
                var originPoint = new Point() { X = origin.X, Y = origin.Y, Z = origin.Z };
                if (!originPoint.IsEqualTo(cone.Origin) && !originPoint.VectorTo(cone.Origin).IsParallelTo(cone.Axis))
                {
                    continue;
                }

                candidateFaces.Add(revitFace);
            }

            return candidateFaces;
        }

        private IEnumerable<Face> GetQuickFilteredFacesActual(RevolvedFace revolvedFace, FaceArray revitCandidateFaces)
        {
            // The profile curve is converted to a Revit curve here only so its runtime type can be
            // compared.
            var curveCreator = _curveCreatorFactory.GetCurveCreator(revolvedFace.Curve.Type);
            var curve = curveCreator.Create(revolvedFace.Curve);

            var candidateFaces = new List<Face>();
            foreach (Face revitFace in revitCandidateFaces)
            {
                var revitRevolvedFace = revitFace as Autodesk.Revit.DB.RevolvedFace;
                if (null == revitRevolvedFace)
                {
                    continue;
                }

                var revitCurve = revitRevolvedFace.Curve;
                // Only the curve's concrete type is compared, for example arc against arc. Telling
                // apart faces with the same curve type is left to the face matcher.
                if (curve.GetType() != revitCurve.GetType())
                {
                    continue;
                }

                candidateFaces.Add(revitFace);
            }

            return candidateFaces;
        }

        /// <summary>
        /// Generic faces keep every Revit face that is neither planar nor cylindrical.
        /// </summary>
        private IEnumerable<Face> GetQuickFilteredFacesActual(GenericFace genericFace, FaceArray revitCandidateFaces)
        {
            var candidateFaces = new List<Face>();
            foreach (Face revitFace in revitCandidateFaces)
            {
                if (revitFace is Autodesk.Revit.DB.PlanarFace)
                {
                    continue;
                }

                if (revitFace is Autodesk.Revit.DB.CylindricalFace)
                {
                    continue;
                }

                candidateFaces.Add(revitFace);
            }

            return candidateFaces;
        }

        private IRevitFaceMatcher GetRevitFaceMatcher(IFace face)
        {
            // Only planar faces get a matcher chosen by how they were created. All other kinds use
            // the fuzzy matcher.
            if (face is PlanarFace)
            {
                return GetRevitFaceMatcher(face as PlanarFace);
            }
            return new FuzzyFaceMatcher(_curveCreatorFactory, new FuzzyEdgeLoopMatcher2());
        }

        private IRevitFaceMatcher GetRevitFaceMatcher(PlanarFace planarFace)
        {
            if (IsHalfRevolutionFace(planarFace))
            {
                // Planar faces from a half revolution get the half-revolve matcher with fuzzy
                // edge-loop matching. Other planar faces get the common matcher with strict loop
                // matching.
                return new HalfRevolveFaceMatcher(_curveCreatorFactory, new FuzzyEdgeLoopMatcher(), _elementMgr, _profileCreator);
            }

            return new CommonFaceMatcher(_curveCreatorFactory, new StrictEdgeLoopMatcher());
        }

        private IRevitFaceMatcher GetFuzzyRevitFaceMatcher(IFace face)
        {
            // The face argument is not consulted; every multi-face match uses the fuzzy matcher.
            return new FuzzyFaceMatcher(_curveCreatorFactory, new FuzzyEdgeLoopMatcher2());
        }

        private bool IsHalfRevolutionFace(PlanarFace planarFace)
        {
            return IsRevolutionFaceWithSpecifiedAngle(planarFace, Math.PI);
        }

        private bool IsFullRevelutionFace(PlanarFace planarFace)
        {
            // A 2π sweep is a full revolution.
            return IsRevolutionFaceWithSpecifiedAngle(planarFace, 2*Math.PI);
        }

        private bool IsRevolutionFaceWithSpecifiedAngle(PlanarFace planarFace, double dAngle)
        {
            // Looks up the component feature that created the face. Its Type decides whether the
            // face came from a revolve at all.
            var revolveElement = _elementMgr.FindElement<Component.Feature>(planarFace.CreatedByFeatureId);
            if (Component.Feature.FeatureType.Revolved != revolveElement.Type)
            {
                return false;
            }
            var revolveFeature = revolveElement as Component.Revolution;
            // The sweep is the absolute difference of end and start angles, compared within
            // tolerance. Example: start 0 and end π give π, so a half revolution; start π/2 and
            // end 5π/2 give 2π.
            return Math.Abs(revolveFeature.Definition.EndAngle - revolveFeature.Definition.StartAngle).IsAlmostEqualTo(dAngle);
        }
    }
}
