/*
 * Provides the shared steps that concrete extrusion creators use to turn a translated extrusion
 * feature into a Revit family form with parametric extents. CreateStartEndRefPlanes builds the
 * start and end reference planes. It then calls AddDimensionOnStartEndPlane to tie them to family
 * parameters and AlignStartEndReferencePlane to lock them to any other planes the definition
 * names. AlignStartEndFacesWithReferencePlanes takes a built form together with such planes and
 * locks its end faces to them. Revit failures in these steps are rewrapped as
 * ExtrusionCreatorException with FeatureExtrusionError, except for aligned-plane creation, which
 * is only logged.
 */
using System;
using Autodesk.Revit.DB;
using Autodesk.Revit.ApplicationServices;


using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;

using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

using Element = Autodesk.Inventor.RFATranslator.Translate.Component.Element;
using Extrusion = Autodesk.Inventor.RFATranslator.Translate.Component.Extrusion;
using Sketch = Autodesk.Inventor.RFATranslator.Translate.Component.Sketch;
using ReferencePlane = Autodesk.Revit.DB.ReferencePlane;
using Plane = Autodesk.Revit.DB.Plane;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    /// <summary>
    /// This class is a base class for extrusion feature creation.
    /// </summary>
    internal abstract class ExtrusionCreator : IFeatureCreator
    {
        /// <summary>
        /// Fields marked protected are used directly by subclasses; the private ones are reached
        /// only through the helper methods below.
        /// </summary>
        protected ElementManager _elementManager;
        private IRevitElementManager _revitElementManager;
        protected IRevitObjectFactory _revitObjectFactory;
        private IRevitParameterUtil _revitParameterUtil;
        protected IRevitViewUtil _revitViewUtil;
        private IReferencePlaneCreator _referencePlaneCreator;

        protected ICreatorLogWriter _logWriter;
        protected ISketchCreator _sketchCreator;
        protected IProfileCreator _profileCreator;
        protected IProfileReferenceCreator _profileReferenceCreator;
        protected RevitFailuresProcessor _creatorFailuresProcessor;

        /// <summary>
        /// Implemented by each concrete creator to build the Revit form for one feature, using the
        /// helpers below for its reference planes, dimensions and alignments.
        /// </summary>
        public abstract CombinableElement Create(Feature feature);

        /// <summary>
        /// Only stores the collaborators and validates nothing, so a null argument shows up only
        /// when a helper first uses it.
        /// </summary>
        public ExtrusionCreator(ElementManager elementManager,
            IRevitElementManager revitElementManager,
            IRevitObjectFactory revitObjectFactory,
            IRevitParameterUtil revitParameterUtil,
            IRevitViewUtil revitViewUtil,
            ISketchCreator sketchCreator,
            IProfileCreator profileCreator,
            IProfileReferenceCreator profileReferenceCreator,
            IReferencePlaneCreator referencePlaneCreator,
            ICreatorLogWriter logWriter,
            RevitFailuresProcessor creatorFailuresProcessor)
        {
            _elementManager = elementManager;
            _revitElementManager = revitElementManager;
            _revitObjectFactory = revitObjectFactory;
            _revitParameterUtil = revitParameterUtil;
            _revitViewUtil = revitViewUtil;
            _referencePlaneCreator = referencePlaneCreator;
            
            _logWriter = logWriter;
            _sketchCreator = sketchCreator;
            _profileCreator = profileCreator;
            _profileReferenceCreator = profileReferenceCreator;
            _creatorFailuresProcessor = creatorFailuresProcessor;
        }

        protected void CreateStartEndRefPlanes(Extrusion extrusion, out ReferencePlane revitStartRefPlane, out ReferencePlane revitEndRefPlane)
        {
            // Assigned first so every early return below hands back null for both planes; callers
            // must treat null as meaning the extrusion has no extent planes.
            revitStartRefPlane = null;
            revitEndRefPlane = null;

            // if no extent planes exist, method is finished
            if (extrusion.StartReferencePlaneId == Element.InvalidId ||
                extrusion.EndReferencePlaneId == Element.InvalidId)
                return;

            // An invalid sketch plane id also ends the method with both planes null, so no
            // dimensions or alignments are made.
            Sketch sketch = _elementManager.FindElement<Sketch>(extrusion.Definition.SketchId);
            if (sketch.SketchPlaneId == Element.InvalidId)
                return;

            PlanarEntity sketchPlane = _elementManager.FindElement<PlanarEntity>(sketch.SketchPlaneId);
            // The sketch plane has a Revit counterpart only when it carries an aligned reference
            // plane id; otherwise revitSketchPlane stays null and only the start-to-end dimension
            // can be added later.
            ReferencePlane revitSketchPlane = (sketchPlane.AlignedRefPlaneId == Element.InvalidId) ? null : _revitElementManager.FindReferencePlane(sketchPlane.AlignedRefPlaneId);

            try
            {
                // A creator failure for either plane aborts the whole feature as an
                // ExtrusionCreatorException, unlike the aligned planes in
                // CreateStartEndAlignedRefPlanes, which are only logged.
                Component.ReferencePlane startRefPlane = _elementManager.FindElement<Component.ReferencePlane>(extrusion.StartReferencePlaneId);
                revitStartRefPlane = _referencePlaneCreator.Create(startRefPlane);
                Component.ReferencePlane endRefPlane = _elementManager.FindElement<Component.ReferencePlane>(extrusion.EndReferencePlaneId);
                revitEndRefPlane = _referencePlaneCreator.Create(endRefPlane);
            }
            catch (ReferencePlaneCreatorException ex)
            {
                throw new ExtrusionCreatorException("failed to create start/end reference plane", ex, ErrorCode.FeatureExtrusionError);
            }

            // Dimensions are added before alignments, and both steps need the two Revit planes
            // created just above to be non-null.
            AddDimensionOnStartEndPlane(revitSketchPlane, revitStartRefPlane, revitEndRefPlane, extrusion.Definition);
            AlignStartEndReferencePlane(revitStartRefPlane, revitEndRefPlane, extrusion);
        }

        /// <summary>
        /// create the start/end aligned reference plane
        /// </summary>
        protected void CreateStartEndAlignedRefPlanes(Extrusion extrusion, out ReferencePlane revitStartAlignedRefPlane, out ReferencePlane revitEndAlignedRefPlane)
        {
            revitStartAlignedRefPlane = null;
            revitEndAlignedRefPlane = null;

            // Both lookups share one try block, so a creator failure on the start plane skips the
            // end plane too, and any output not reached stays null.
            var extrusionDef = extrusion.Definition;
            try
            {
                uint startAlignedRefPlaneId = extrusionDef.GetAlignedStartRefPlaneId();

                // An invalid id means the definition names no aligned plane for that end, and the
                // matching output stays null.
                if (startAlignedRefPlaneId != Element.InvalidId)
                {
                    Component.ReferencePlane refPlane = _elementManager.FindElement<Component.ReferencePlane>(startAlignedRefPlaneId);
                    revitStartAlignedRefPlane = _referencePlaneCreator.Create(refPlane);
                }

                uint endAlignedRefPlaneId = extrusionDef.GetAlignedEndRefPlaneId();

                if (endAlignedRefPlaneId != Element.InvalidId)
                {
                    Component.ReferencePlane refPlane = _elementManager.FindElement<Component.ReferencePlane>(endAlignedRefPlaneId);
                    revitEndAlignedRefPlane = _referencePlaneCreator.Create(refPlane);
                }
            }
            catch (ReferencePlaneCreatorException)
            {
                // don't need to throw exception to cancel process, just report to reviewer
                _logWriter.ReportError(extrusion.Id, ErrorCode.ReferencePlaneCreatorError,
                    "failed to create extent reference plane");
            }
        }

        protected void AddDimensionOnStartEndPlane(
            ReferencePlane revitSketchRefPlane,
            ReferencePlane revitStartRefPlane,
            ReferencePlane revitEndRefPlane,
            Extrusion.ExtrusionDef def)
        {
            try
            {
                // The view is picked from the sketch plane's normal, or from the start plane's
                // when there is no sketch plane, so revitStartRefPlane must be non-null whenever
                // revitSketchRefPlane is null.
                View revitDimensioningView = _revitViewUtil.GetDimensioningViewByCutDirection((revitSketchRefPlane ?? revitStartRefPlane).Normal);

                uint paramId = def.GetStartOffsetParameterId();
                // Offset dimensions run from the sketch plane to the start or end plane, so each
                // needs both a parameter id and a sketch plane; an extrusion with only a depth
                // parameter gets just the start-to-end dimension below.
                if (Element.InvalidId != paramId && null != revitSketchRefPlane)
                {
                    FamilyParameter revitFamilyParam = _revitElementManager.FindFamilyParameter(paramId);
                    _revitObjectFactory.NewDimension(revitDimensioningView, revitSketchRefPlane, revitStartRefPlane, revitFamilyParam);
                }
                paramId = def.GetEndOffsetParameterId();
                if (Element.InvalidId != paramId && null != revitSketchRefPlane)
                {
                    FamilyParameter revitFamilyParam = _revitElementManager.FindFamilyParameter(paramId);
                    _revitObjectFactory.NewDimension(revitDimensioningView, revitSketchRefPlane, revitEndRefPlane, revitFamilyParam);
                }
                paramId = def.GetExtrudeParameterId();
                if (Element.InvalidId != paramId)
                {
                    FamilyParameter revitFamilyParam = _revitElementManager.FindFamilyParameter(paramId);
                    // The depth dimension spans the start and end planes and needs no sketch
                    // plane.
                    _revitObjectFactory.NewDimension(revitDimensioningView, revitStartRefPlane, revitEndRefPlane, revitFamilyParam);
                }
            }
            catch (TransactionFailException ex)
            {
                throw new ExtrusionCreatorException("failed to add parameter dimension", ex, ErrorCode.FeatureExtrusionError);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new ExtrusionCreatorException("failed to add parameter dimension", ex, ErrorCode.FeatureExtrusionError);
            }
        }

        protected void AlignStartEndReferencePlane(ReferencePlane revitStartRefPlane, ReferencePlane revitEndRefPlane, Extrusion extrusion)
        {

            var def = extrusion.Definition;
            try
            {
                // The view comes from the start plane's normal, which requires revitStartRefPlane
                // to be non-null.
                View revitDimensioningView = _revitViewUtil.GetDimensioningViewByCutDirection(revitStartRefPlane.Normal);

                uint startAlignedRefPlaneId = def.GetAlignedStartRefPlaneId();

                // An aligned id equal to the extrusion's own start plane id names that same plane,
                // so no alignment is added; only a distinct plane is created and locked to the
                // start plane.
                if ((Element.InvalidId != startAlignedRefPlaneId) && (startAlignedRefPlaneId != extrusion.StartReferencePlaneId))
                {
                    ReferencePlane refPlane = _referencePlaneCreator.Create(_elementManager.FindElement<Component.ReferencePlane>(startAlignedRefPlaneId));

                    _revitObjectFactory.NewAlignment(revitDimensioningView,
                        RevitAPIWrapper.ReferenceOfReferencePlane(refPlane),
                        RevitAPIWrapper.ReferenceOfReferencePlane(revitStartRefPlane));
                }

                uint endAlignedRefPlaneId = def.GetAlignedEndRefPlaneId();

                // Same rule for the end: the plane is skipped when it is the extrusion's own end
                // plane.
                if ((Element.InvalidId != endAlignedRefPlaneId) && (endAlignedRefPlaneId != extrusion.EndReferencePlaneId))
                {
                    ReferencePlane refPlane = _referencePlaneCreator.Create(_elementManager.FindElement<Component.ReferencePlane>(endAlignedRefPlaneId));
                    _revitObjectFactory.NewAlignment(revitDimensioningView,
                        RevitAPIWrapper.ReferenceOfReferencePlane(refPlane),
                        RevitAPIWrapper.ReferenceOfReferencePlane(revitEndRefPlane));
                }
            }
            catch (ReferencePlaneCreatorException ex)
            {
                throw new ExtrusionCreatorException("failed to create start/end reference plane", ex, ErrorCode.FeatureExtrusionError);
            }
            catch (TransactionFailException ex)
            {
                throw new ExtrusionCreatorException("failed to align start/end reference plane", ex, ErrorCode.FeatureExtrusionError);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new ExtrusionCreatorException("failed to align start/end reference plane", ex, ErrorCode.FeatureExtrusionError);
            }
        }

        /// <summary>
        /// Aligns the coplanar start/end faces of the extrusion with the given reference planes.
        /// </summary>
        protected void AlignStartEndFacesWithReferencePlanes(GenericForm extrusion, ReferencePlane revitStartRefPlane, ReferencePlane revitEndRefPlane)
        {
            // just do nothing if there is no valid reference plane
            if (revitStartRefPlane == null &&
                revitEndRefPlane == null)
                return;

            try
            {
                // Either plane can set the view direction, with the start plane preferred when
                // both exist; the early return guarantees at least one is non-null.
                Plane plane = RevitAPIWrapper.PlaneOfReferencePlane(revitStartRefPlane ?? revitEndRefPlane);
                View revitDimensioningView = _revitViewUtil.GetDimensioningViewByCutDirection(plane.Normal);

                var options = _revitObjectFactory.NewOptions();
                // Face references are filled in only when ComputeReferences is set, and
                // NewAlignment below needs revitFace.Reference.
                options.ComputeReferences = true;
                var geomElem = extrusion.get_Geometry(options);

                foreach (var geomObj in geomElem)
                {
                    Solid solid = geomObj as Solid;
                    if (solid == null)
                        continue;
                    // A missing plane counts as already found, so only planes that exist are
                    // searched for and the early break can still fire.
                    bool foundStart = (revitStartRefPlane == null) ? true : false;
                    bool foundEnd = (revitEndRefPlane == null) ? true : false;
                    foreach (Face revitFace in solid.Faces)
                    {
                        // The else-if lets one face match at most one plane, and IsCoplanar is
                        // never called with a null plane because that plane's flag starts true.
                        if (!foundStart && RevitObjectExtensionUtils.IsCoplanar(revitFace, revitStartRefPlane))
                        {
                            _revitObjectFactory.NewAlignment(revitDimensioningView,
                                RevitAPIWrapper.ReferenceOfReferencePlane(revitStartRefPlane),
                                revitFace.Reference);
                            foundStart = true;
                        }
                        else if (!foundEnd && RevitObjectExtensionUtils.IsCoplanar(revitFace, revitEndRefPlane))
                        {
                            _revitObjectFactory.NewAlignment(revitDimensioningView,
                                RevitAPIWrapper.ReferenceOfReferencePlane(revitEndRefPlane),
                                revitFace.Reference);
                            foundEnd = true;
                        }

                        // Stops scanning this solid once both ends are aligned; the flags are
                        // reset for the next solid, so each solid gets its own alignments.
                        if (foundStart && foundEnd)
                        {
                            break;
                        }
                    }
                } 
            }
            catch (TransactionFailException ex)
            {
                throw new ExtrusionCreatorException("failed to align start/end face", ex, ErrorCode.FeatureExtrusionError);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new ExtrusionCreatorException("failed to align start/end face", ex, ErrorCode.FeatureExtrusionError);
            }
        }

        protected void AssociateExtrusionParameter(uint paramId, BuiltInParameter builtInParam, GenericForm revitExtrusion)
        {
            // An invalid parameter id leaves the Revit parameter unassociated, so callers can pass
            // optional ids without checking them.
            if (paramId != Element.InvalidId)
            {
                FamilyParameter revitFamilyParam = _revitElementManager.FindFamilyParameter(paramId);
                _revitParameterUtil.AssociateElementParameterToFamilyParameter(revitExtrusion, builtInParam, revitFamilyParam);
            }
        }

    }
}
