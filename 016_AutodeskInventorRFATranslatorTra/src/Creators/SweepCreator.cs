/*
 * Base class for sweep feature creators. Subclasses implement Create, while the helpers here do
 * the shared geometric work. GetProfileLocation maps the sweep's profile plane location onto the
 * Revit enum. CalculateProfileRefPlaneTransformation derives the matrix that places the profile
 * against the path curve chosen by ProfileLocationCurveIndex. TransformProfiles, together with
 * TransformGeometry, copies profiles with every geometry moved by a matrix. The helpers look
 * elements up only through the ElementManager set in the constructor.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;
using System.Linq;
using Plane = Autodesk.Inventor.RFATranslator.Translate.Component.Plane;
using Sketch = Autodesk.Inventor.RFATranslator.Translate.Component.Sketch;
using Sweep = Autodesk.Inventor.RFATranslator.Translate.Component.Sweep;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal abstract class SweepCreator : IFeatureCreator
    {
        /// <summary>
        /// The constructor injects each collaborator once and exposes it to subclasses; nothing
        /// here checks them for null.
        /// </summary>
        protected ElementManager _elementMgr;
        protected IRevitObjectFactory _revitObjectFactory;
        protected IRevitViewUtil _revitViewUtil;
        protected IPathCreator _pathCreator;
        protected ISketchCreator _sketchCreator;
        protected IProfileReferenceCreator _profileReferenceCreator;
        protected IPathReferenceCreator _pathReferenceCreator;
        protected ICreatorLogWriter _logWriter;
        protected RevitFailuresProcessor _creatorFailuresProcessor;

        public SweepCreator(ElementManager elementMgr, IRevitObjectFactory revitObjectFactory,
            IRevitViewUtil revitViewUtil, IPathCreator pathCreator, ISketchCreator sketchCreator,
            IProfileReferenceCreator profileReferenceCreator, IPathReferenceCreator pathReferenceCreator,
            ICreatorLogWriter logWriter, RevitFailuresProcessor creatorFailuresProcessor)
        {
            _elementMgr = elementMgr;
            _revitObjectFactory = revitObjectFactory;
            _revitViewUtil = revitViewUtil;
            _pathCreator = pathCreator;
            _sketchCreator = sketchCreator;
            _profileReferenceCreator = profileReferenceCreator;
            _pathReferenceCreator = pathReferenceCreator;
            _logWriter = logWriter;
            _creatorFailuresProcessor = creatorFailuresProcessor;
        }

        public abstract CombinableElement Create(Feature feature);

        /// <summary>
        /// Maps each of the three supported locations one to one. Any other value throws
        /// SweepCreatorException with kUnsupportedSweepProfilePlaneLocation.
        /// </summary>
        protected ProfilePlaneLocation GetProfileLocation(Sweep.ProfilePlaneLocationEnum profilePlaneLocation)
        {
            switch (profilePlaneLocation)
            {
                case Sweep.ProfilePlaneLocationEnum.kAlongCurveStart:
                    return ProfilePlaneLocation.Start;
                case Sweep.ProfilePlaneLocationEnum.kAlongCurveMidPlane:
                    return ProfilePlaneLocation.Middle;
                case Sweep.ProfilePlaneLocationEnum.kAlongCurveEnd:
                    return ProfilePlaneLocation.End;
                default:
                    throw new SweepCreatorException("SweepCreator.Create(Sweep.ProfilePlaneLocationEnum profilePlaneLocation)",
                        ErrorCode.kUnsupportedSweepProfilePlaneLocation);
            }
        }

        /// <summary>
        /// Builds a frame from three parts and inverts it. The x axis is the normal of the sketch
        /// plane that holds the profile location curve, the z axis is the sweep's profile plane
        /// normal, and the origin is the profile attachment point. A nonzero ProfilePlaneOffset
        /// then adds a shift along the path sketch's normal.
        /// </summary>
        protected Matrix CalculateProfileRefPlaneTransformation(Sweep sweep)
        {
            // ElementAt throws ArgumentOutOfRangeException when ProfileLocationCurveIndex is past
            // the end of Path. The lookup chain then runs from path entity to sketch entity to
            // that entity's parent sketch.
            var profileLocationCurve = sweep.Path.ElementAt(sweep.ProfileLocationCurveIndex);
            var profileLocationSketchEntity = _elementMgr.FindElement<SketchEntity>(profileLocationCurve.ReferencedSketchEntityId);
            var profileLocationSketchOrVirtualSketch = _elementMgr.FindElement(profileLocationSketchEntity.ParentSketchId);

            // Only a Sketch or a VirtualSketch parent supplies a plane here, and the two types
            // expose it under different property names.
            Plane profileCurveSketchPlane = null;
            if (profileLocationSketchOrVirtualSketch is Sketch)
            {
                profileCurveSketchPlane = ((Sketch)profileLocationSketchOrVirtualSketch).Plane;
            }
            else if (profileLocationSketchOrVirtualSketch is VirtualSketch)
            {
                profileCurveSketchPlane = ((VirtualSketch)profileLocationSketchOrVirtualSketch).SketchPlane;
            }

            var origin = sweep.ProfileAttachmentPoint;
            var xAxis = profileCurveSketchPlane.Normal;

            // Only a normal equal to (0,0,-1) under IsEqualTo is scaled by -1. Tilted normals keep
            // their direction.
            if (xAxis.IsEqualTo(new Vector { X = 0.0, Y = 0.0, Z = -1.0 }))
            {
                xAxis = xAxis.ScaleBy(-1.0);
            }

            var zAxis = sweep.ProfilePlaneNormal;
            // The y axis comes from x cross z. SetCoordinateSystem then receives yAxis before
            // xAxis, so swapping those arguments would give a different frame, and the inverse of
            // that frame is what is kept.
            var yAxis = xAxis.CrossProduct(zAxis);

            var profileRefPlaneTm = new Matrix().SetCoordinateSystem(origin, yAxis, xAxis, zAxis).Inverse();

            // Worked example: a path sketch normal of (0,0,1) with ProfilePlaneOffset 2.5 gives a
            // translation of (0,0,2.5), which PostMultiplyBy applies after the inverse. The path
            // sketch is found as a Sketch by sweep.SketchId, not through the profile curve's
            // parent.
            if (!sweep.ProfilePlaneOffset.IsZero())
            {
                //! construct the translate within current SketchPlaneRef.
                var pathPlanarNormal = _elementMgr.FindElement<Sketch>(sweep.SketchId).Plane.Normal;
                var sketchPlaneTransMatrix = new Matrix();
                // The normal's components are copied into a new Vector before ScaleBy, so the
                // vector that gets scaled is not the sketch's own Normal object.
                var translation = new Vector
                {
                    X = pathPlanarNormal.X, Y = pathPlanarNormal.Y, Z = pathPlanarNormal.Z
                }.ScaleBy(sweep.ProfilePlaneOffset);
                sketchPlaneTransMatrix.Translation = translation;
                profileRefPlaneTm = profileRefPlaneTm.PostMultiplyBy(sketchPlaneTransMatrix);
            }

            return profileRefPlaneTm;
        }

        /// <summary>
        /// Returns new Profile, path-list and ProfileEntity objects in the input's nesting and
        /// order. Each new entity carries only the transformed Geometry. Empty input gives an empty
        /// list. Any geometry that cannot be transformed aborts the whole call with
        /// NotSupportedException.
        /// </summary>
        protected IEnumerable<Profile> TransformProfiles(IEnumerable<Profile> profiles, Matrix transform)
        {
            List<Profile> transformedProfiles = new List<Profile>();
            foreach (Profile profile in profiles)
            {
                Profile transformedProfile = new Profile();
                transformedProfiles.Add(transformedProfile);
                transformedProfile.ProfilePaths = new List<List<ProfileEntity>>();

                foreach (List<ProfileEntity> profilePath in profile.ProfilePaths)
                {
                    List<ProfileEntity> transformedProfilePath = new List<ProfileEntity>();
                    transformedProfile.ProfilePaths.Add(transformedProfilePath);
                    foreach (ProfileEntity pEntity in profilePath)
                    {
                        Geometry transformedGeometry = TransformGeometry(pEntity.Geometry, transform);
                        ProfileEntity transformedPEntity = new ProfileEntity() {Geometry = transformedGeometry};
                        transformedProfilePath.Add(transformedPEntity);
                    }
                }
            }

            return transformedProfiles;
        }

        /// <summary>
        /// The dynamic call binds TransformBy on the geometry's runtime type. A null geometry, a
        /// type with no matching TransformBy, or a result that cannot be converted to Geometry
        /// raises RuntimeBinderException. That exception is rethrown as NotSupportedException with
        /// the original as the inner exception.
        /// </summary>
        protected Geometry TransformGeometry(dynamic geometry, Matrix m)
        {
            try
            {
                return geometry.TransformBy(m);
            }
            catch (Microsoft.CSharp.RuntimeBinder.RuntimeBinderException ex)
            {
                throw new NotSupportedException("Not supported input geometry!", ex);
            }
        }
    }
}
