/*
 * Creates a Revit reference curve on a given sketch plane from one sketch entity and registers it
 * under the entity's id. The curve geometry comes from a creator chosen by geometry type, and the
 * object factory places it as a reference curve. Curve, transaction and Revit API failures become
 * ReferenceCurveCreatorException, which is logged against the sketch entity id and rethrown.
 */
#region Namespaces
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
using Autodesk.Revit.DB;
#endregion

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class ReferenceCurveCreator : IReferenceCurveCreator
    {
        public ReferenceCurveCreator(IRevitElementManager revitElementManager, IRevitObjectFactory revitObjectFactory,
                                     ICurveCreatorFactory creatorFactory, ICreatorLogWriter logWriter)
        {
            _revitElementManager = revitElementManager;
            _revitObjectFactory = revitObjectFactory;
            _creatorFactory = creatorFactory;
            _logWriter = logWriter;
        }

        public ModelCurve Create(SketchEntity sketchCurve, Autodesk.Revit.DB.SketchPlane revitSketchPlane)
        {
            try
            {
                // The inner try converts failures into ReferenceCurveCreatorException. The
                // conversion happens inside the outer try, so the outer catch logs each such
                // failure once before rethrowing.
                try
                {
                    Autodesk.Revit.DB.Curve revitCurve = _creatorFactory.GetCurveCreator(sketchCurve.Geometry.Type).Create(sketchCurve.Geometry);

                    ModelCurve revitModelCurve = _revitObjectFactory.NewReferenceCurve(revitCurve, revitSketchPlane);
                    // Registration comes only after the reference curve exists, so a failed
                    // creation registers nothing. PathReferenceCreator later looks reference
                    // curves up by this same sketch entity id.
                    _revitElementManager.RegisterReferenceCurve(sketchCurve.Id, revitModelCurve);

                    return revitModelCurve;
                }
                catch (CurveCreatorException ex)
                {
                    throw new ReferenceCurveCreatorException("ReferenceCurveCreator.Create failed to create curve geometry",
                                                                     ex, Component.ErrorDefinitions.ErrorCode.ReferenceCurveCreationFailure);
                }
                catch ( TransactionFailException ex )
                {
                    throw new ReferenceCurveCreatorException("ReferenceCurveCreator.Create Revit API failed",
                                                                     ex, Component.ErrorDefinitions.ErrorCode.ReferenceCurveCreationFailure);
                }
                catch (ApplicationException ex)
                {
                    throw new ReferenceCurveCreatorException("ReferenceCurveCreator.Create Revit API failed",
                                                                     ex, Component.ErrorDefinitions.ErrorCode.ReferenceCurveCreationFailure);
                }
            }
            catch (ReferenceCurveCreatorException ex)
            {
                _logWriter.ReportError(sketchCurve.Id, ex.ErrorCode, ex.Message);
            
                // Rethrowing with throw; gives callers the original error code and stack trace.
                throw;
            }
        }

        #region Private members
        private IRevitElementManager _revitElementManager;
        private IRevitObjectFactory _revitObjectFactory;
        private ICurveCreatorFactory _creatorFactory;
        private ICreatorLogWriter _logWriter;
        #endregion
    } // ReferenceCurveCreator
}
