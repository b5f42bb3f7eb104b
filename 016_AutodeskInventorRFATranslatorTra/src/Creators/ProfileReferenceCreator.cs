/*
 * Ties the curves of a created profile back to their sketch reference curves with alignments in a
 * given view. For each entity of each path it looks up the model curve registered for the
 * referenced sketch entity and rebuilds the entity's shape as a Revit curve. It then aligns every
 * supplied profile curve whose intersection with that shape is Equal. Failures are wrapped with
 * the profile-plane error code and then caught by the outer handler, so the method returns
 * normally. In that case the remaining entities are skipped and alignments already made stay in
 * place.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using System.Collections.Generic;
    using System.Linq;
    using Autodesk.Inventor.RFATranslator.Translate.Component;
    using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
    using Autodesk.Revit.DB;
    using ProfilePath = System.Collections.Generic.List<Autodesk.Inventor.RFATranslator.Translate.Component.ProfileEntity>;
    using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

    internal class ProfileReferenceCreator : IProfileReferenceCreator
    {
        private IRevitElementManager _revitElementManager = null;
        private IRevitObjectFactory _revitObjectFactory = null;
        private ICurveCreatorFactory _creatorFactory = null;

        public ProfileReferenceCreator(IRevitElementManager revitElementManager, IRevitObjectFactory revitObjectFactory, ICurveCreatorFactory creatorFactory, ICreatorLogWriter logWriter)
        {
            _revitElementManager = revitElementManager;
            _revitObjectFactory = revitObjectFactory;
            _creatorFactory = creatorFactory;
        }

        public void Create(Profile profile, IEnumerable<Curve> profileCurves, View view)
        {
            try
            {
                try
                {
                    foreach (ProfilePath path in profile.ProfilePaths)
                    {
                        foreach (ProfileEntity entity in path)
                        {
                            // The reference curve comes from the Revit element manager, keyed by
                            // the sketch entity id that this entity refers to.
                            ModelCurve referenceCurve = _revitElementManager.FindReferenceCurve(entity.ReferencedSketchEntityId);
                            Geometry curveGeometry = entity.Geometry;
                            // The curve creator is chosen by the geometry's Type, so lines, arcs
                            // and other kinds each go through their own creator.
                            ICurveCreator creator = _creatorFactory.GetCurveCreator(curveGeometry.Type);
                            Curve profileEntityCurveShape = creator.Create(curveGeometry);
                            // Intersect returns Equal only when the two curves coincide, so just
                            // the profile curves matching this entity's shape get aligned;
                            // profileCurves is enumerated again for every entity.
                            foreach (var profileCurve in profileCurves.Where(profileCurve => profileEntityCurveShape.Intersect(profileCurve) == SetComparisonResult.Equal))
                            {
                                // The alignment binds the reference curve's geometry reference to
                                // the profile curve's reference in the supplied view.
                                _revitObjectFactory.NewAlignment(view, referenceCurve.GeometryCurve.Reference, profileCurve.Reference);
                            }
                        }
                    }
                }
                catch (CurveCreatorException e)
                {
                    throw new ProfileReferenceCreatorException("ProfilereferenceCreator.Create failed to create curve geometry", e, ErrorDefinitions.ErrorCode.MESSAGE_CODE_PROFILE_PLANE_CREATION_FAILED);
                }
                catch (TransactionFailException e)
                {
                    throw new ProfileReferenceCreatorException("ProfilereferenceCreator.Create Revit API failed", e, ErrorDefinitions.ErrorCode.MESSAGE_CODE_PROFILE_PLANE_CREATION_FAILED);
                }
                catch (Autodesk.Revit.Exceptions.ApplicationException e)
                {
                    throw new ProfileReferenceCreatorException("ProfilereferenceCreator.Create Revit API failed", e, ErrorDefinitions.ErrorCode.MESSAGE_CODE_PROFILE_PLANE_CREATION_FAILED);
                }
            }
            catch (ProfileReferenceCreatorException)
            {
            }
        }
    }
}
