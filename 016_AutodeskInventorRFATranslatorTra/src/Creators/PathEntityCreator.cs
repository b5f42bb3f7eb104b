/*
 * Turns one sweep path entity into a Revit geometry reference. It looks up the sketch entity that
 * the path entity points to, then that entity's parent sketch. It gets a Revit sketch plane for
 * that sketch from the sketch creator or the virtual sketch creator. It then builds the curve with
 * a creator chosen by geometry type and places it as a model curve on that plane. PathCreator
 * collects the returned reference into its ReferenceArray.
 */
#region Namespaces
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
#endregion

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class PathEntityCreator : IPathEntityCreator
    {
        public PathEntityCreator(ElementManager elementMgr, IRevitObjectFactory revitObjectFactory,
                                 ICurveCreatorFactory curveCreatorFactory, ISketchCreator sketchCreator,
                                 IVirtualSketchCreator virtualSketchCreator)
        {
            _elementMgr = elementMgr;
            _revitObjectFactory = revitObjectFactory;
            _curveCreatorFactory = curveCreatorFactory;
            _sketchCreator = sketchCreator;
            _virtualSketchCreator = virtualSketchCreator;
        }

        public Reference Create(PathEntity pathEntity)
        {
            SketchEntity referencedSketchEntity = _elementMgr.FindElement<SketchEntity>(pathEntity.ReferencedSketchEntityId);
            Component.Element parentSketch = _elementMgr.FindElement(referencedSketchEntity.ParentSketchId);
            
            // Stays null when the parent is neither a Sketch nor a VirtualSketch, and is then
            // passed to NewModelCurve as it is.
            Autodesk.Revit.DB.SketchPlane revitSketchPlane = null;
            try
            {
                if (parentSketch is Component.Sketch)
                {
                    var revitComponentSketch = parentSketch as Component.Sketch;
                    revitSketchPlane = _sketchCreator.Create(revitComponentSketch);
                }
                else if (parentSketch is VirtualSketch)
                {
                    var virtualSketch = parentSketch as VirtualSketch;
                    revitSketchPlane = _virtualSketchCreator.Create(virtualSketch);
                }
            }
            catch (SketchCreatorException ex)
            {
                // Sketch plane failures are reported with the same profile creation error code
                // that curve failures below use.
                throw new PathEntityCreatorException("failed to find/create path entity sketch", ex, Component.ErrorDefinitions.ErrorCode.SweepPathProfileCreationFailure);
            }

            try
            {
                // The geometry's Type decides which curve creator builds the Revit curve.
                Curve curve = _curveCreatorFactory.GetCurveCreator(pathEntity.Geometry.Type).Create(pathEntity.Geometry);
                Autodesk.Revit.DB.ModelCurve refCurve = _revitObjectFactory.NewModelCurve(curve, revitSketchPlane);

                // The caller receives only the reference of the new model curve's geometry, not
                // the model curve element.
                return refCurve.GeometryCurve.Reference;
            }
            catch (CurveCreatorException ex)
            {
                throw new PathEntityCreatorException("failed to create path entity curve", ex, Component.ErrorDefinitions.ErrorCode.SweepPathProfileCreationFailure);
            }
        }
        #region Private members
        private ElementManager _elementMgr;
        private IRevitObjectFactory _revitObjectFactory;
        private ICurveCreatorFactory _curveCreatorFactory;
        private ISketchCreator _sketchCreator;
        private IVirtualSketchCreator _virtualSketchCreator;
        #endregion
    } // PathEntityCreator
}
