/*
 * Aligns existing Revit reference curves with the curves of a sweep path. For each path entity it
 * finds the Revit reference curve for its referenced sketch entity and takes a dimensioning view
 * from the normal of that curve's sketch plane. It then adds an alignment between the reference
 * curve and each coinciding path curve. Transaction and Revit API failures are rewrapped with the
 * SweepPathRefAlignmentCreationFailure code.
 */
#region Namespaces
using System.Collections.Generic;
using System.Linq;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
#endregion

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class PathReferenceCreator : IPathReferenceCreator
    {
        public PathReferenceCreator(IRevitObjectFactory revitObjectFactory, IRevitElementManager revitElementMgr, IRevitViewUtil revitViewUtil)
        {
            _revitObjectFactory = revitObjectFactory;
            _revitElementMgr = revitElementMgr;
            _revitViewUtil = revitViewUtil;
        }

        /// <summary>
        /// revitPathCurves is filtered again for every path entity, so it must be enumerable more
        /// than once. For example, 3 entities and 4 path curves give 12 Intersect calls.
        /// </summary>
        public void Create(IEnumerable<PathEntity> path, IEnumerable<Autodesk.Revit.DB.Curve> revitPathCurves)
        {
            try
            {
                foreach (PathEntity pathEntity in path)
                {
                    // The lookup key is the sketch entity id, the same key
                    // ReferenceCurveCreator.Create passes to RegisterReferenceCurve.
                    var revitReferenceCurve = _revitElementMgr.FindReferenceCurve(pathEntity.ReferencedSketchEntityId);
                   
                    // The view depends only on the reference curve's sketch plane normal, so all
                    // alignments for one path entity share it.
                    Autodesk.Revit.DB.View view = _revitViewUtil.GetDimensioningViewByNormalDirection(revitReferenceCurve.SketchPlane.GetPlane().Normal);
                    // Only curves reported as Equal, Subset or Superset are aligned; disjoint or merely touching
                    // curves are skipped, and several coinciding curves each get an alignment.
                    foreach( var revitPathCurve in revitPathCurves.Where( revitPathCurve =>
                    {
                        var comparison = revitPathCurve.Intersect( revitReferenceCurve.GeometryCurve );
                        return comparison == Autodesk.Revit.DB.SetComparisonResult.Equal
                            || comparison == Autodesk.Revit.DB.SetComparisonResult.Subset
                            || comparison == Autodesk.Revit.DB.SetComparisonResult.Superset;
                    } ) )
                    {
                        _revitObjectFactory.NewAlignment(view, revitReferenceCurve.GeometryCurve.Reference, revitPathCurve.Reference);
                    }
                }
            }
            catch (TransactionFailException ex)
            {
                throw new PathReferenceCreatorException("PathReferenceCreator.Create Revit API failed", ex, Component.ErrorDefinitions.ErrorCode.SweepPathRefAlignmentCreationFailure);
            }
            catch (ApplicationException ex)
            {
                throw new PathReferenceCreatorException("PathReferenceCreator.Create Revit API failed", ex, Component.ErrorDefinitions.ErrorCode.SweepPathRefAlignmentCreationFailure);
            }
        }

        #region Private members
        private  IRevitObjectFactory _revitObjectFactory;
        private  IRevitElementManager _revitElementMgr;
        private  IRevitViewUtil _revitViewUtil;
        #endregion
    } // PathReferenceCreator
}
