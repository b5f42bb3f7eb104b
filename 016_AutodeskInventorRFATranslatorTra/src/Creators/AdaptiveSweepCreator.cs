/*
 * Turns a translated sweep feature into Revit sweep forms, one per profile along a shared path,
 * and returns them merged into one combined element. The sketch plane, the path references and
 * each profile's curves come from the injected creators. Each profile's curves are drawn as model
 * curves on the sketch plane before its form is built, and profile and path references for
 * dimensioning are added after it. A failures log is opened for the sweep before any work and
 * closed in finally. Collaborator and Revit exceptions are rewrapped as SweepCreatorException,
 * reported against the sweep id and rethrown.
 */
using System.Collections.Generic;
using System.Linq;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using Autodesk.Revit.Exceptions;
using Sketch = Autodesk.Inventor.RFATranslator.Translate.Component.Sketch;
using Sweep = Autodesk.Inventor.RFATranslator.Translate.Component.Sweep;
using Profile = Autodesk.Inventor.RFATranslator.Translate.Component.Profile;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class AdaptiveSweepCreator : SweepCreator
    {
        /// <summary>
        /// Turns each Profile into the curve arrays that become model curves on the sketch plane.
        /// </summary>
        private IProfileCreator _profileCreator;

        public AdaptiveSweepCreator(ElementManager elementMgr, IRevitObjectFactory revitObjectFactory,
            IRevitViewUtil revitViewUtil, IPathCreator pathCreator, ISketchCreator sketchCreator,
            IProfileReferenceCreator profileReferenceCreator, IPathReferenceCreator pathReferenceCreator, 
            IProfileCreator profileCreator, ICreatorLogWriter logWriter, RevitFailuresProcessor creatorFailuresProcessor)
            : base(elementMgr, revitObjectFactory, revitViewUtil, pathCreator, 
                sketchCreator, profileReferenceCreator, pathReferenceCreator, logWriter, creatorFailuresProcessor)
        {
            _profileCreator = profileCreator;
        }

        public override CombinableElement Create(Feature feature)
        {
            // The feature must be a Sweep: with any other type the cast gives null, and sweep.Id
            // throws before the failures log is started.
            Sweep sweep = feature as Sweep;
            RevitFailuresLogger failuresLogger = new RevitFailuresLogger(sweep.Id, _logWriter);
            _creatorFailuresProcessor.StartLog(failuresLogger);
            
            try
            {
                try
                {
                    // Only a cut operation yields a void form; every other operation makes a
                    // solid.
                    bool isSolid = Feature.OperationType.kCutOperation != feature.Operation;
                    var sketchPlane = _sketchCreator.Create(_elementMgr.FindElement<Sketch>(sweep.SketchId));
                    var pathReference = _pathCreator.Create(sweep.Path);
                    var revitCombinableElementArray = _revitObjectFactory.NewCombineElementArray();
                    // The view used for profile dimensions is picked from the sketch plane's
                    // normal, so it depends on how the sketch is oriented.
                    var dimensioningView = _revitViewUtil.GetDimensioningViewByNormalDirection(sketchPlane.GetPlane().Normal);
                    
                    List<Curve> profileCurves = new List<Curve>();
                    List<Curve> pathCurves = new List<Curve>();
                    
                    // The path's geometry is gathered once from the model curves behind its
                    // references and reused for every profile.
                    foreach (Reference path in pathReference)
                    {
                        ModelCurve modelCurve = _revitObjectFactory.GetElement<Revit.DB.Element>(path) as ModelCurve;
                        pathCurves.Add(modelCurve.GeometryCurve);
                    }
                    
                    // Starts at -1 so the increment at the top of the loop gives 0 for the first
                    // profile, matching the index that ElementAt expects below.
                    int profileCounter = -1;
                    foreach (Profile profile in sweep.Profiles)
                    {
                        profileCounter++;
                        var curveArrArray = _profileCreator.Create(profile);
                        var referenceArray = new ReferenceArray();
                        foreach (CurveArray curveArray in curveArrArray)
                        {
                            foreach (Curve curve in curveArray)
                            {
                                ModelCurve modelCurve = _revitObjectFactory.NewModelCurve(curve, sketchPlane);
                                referenceArray.Append(new Reference(modelCurve));
                                // profileCurves is declared outside the loop, so it accumulates:
                                // when the second profile is passed on below, the list still holds
                                // the first profile's curves as well.
                                profileCurves.Add(modelCurve.GeometryCurve);
                            }
                        }
                        // All curves of one profile, from every curve array, go into a single
                        // reference array, so each form is built from exactly one profile.
                        var referenceArrayArray = new ReferenceArrayArray();
                        referenceArrayArray.Append(referenceArray);
                        var sweepForm = _revitObjectFactory.NewSweepForm(pathReference, referenceArrayArray, isSolid);
                        revitCombinableElementArray.Append(sweepForm);
                        
                        // Void forms are never hidden; a solid is hidden only when the sweep is
                        // marked not visible.
                        if (isSolid && !sweep.Visible)
                        {
                            _revitObjectFactory.SetElementInvisible(sweepForm);
                        }
                        
                        _profileReferenceCreator.Create(sweep.Profiles.ElementAt(profileCounter), profileCurves, dimensioningView);
                        // Path references are created again on every profile iteration, with the
                        // same path curves each time.
                        _pathReferenceCreator.Create(sweep.Path, pathCurves);
                    }
                    
                    // With several profiles, the separate forms are merged here into one element.
                    return _revitObjectFactory.CombineElements(revitCombinableElementArray);
                }
                catch (SketchCreatorException ex)
                {
                    // Each collaborator failure is wrapped with the same error code, but with a
                    // message naming the step that failed.
                    throw new SweepCreatorException("SweepCreator failed to create sketch plane", ex,
                        ErrorCode.kSweepCreatorFailure);
                }
                catch (ProfileReferenceCreatorException ex)
                {
                    throw new SweepCreatorException("SweepCreator failed to create profile reference", ex,
                        ErrorCode.kSweepCreatorFailure);
                }
                catch (PathReferenceCreatorException ex)
                {
                    throw new SweepCreatorException("SweepCreator failed to create path reference", ex,
                        ErrorCode.kSweepCreatorFailure);
                }
                catch (TransactionFailException ex)
                {
                    throw new SweepCreatorException("SweepCreator failed to create sweep", ex,
                        ErrorCode.kSweepCreatorFailure);
                }
                catch (Revit.Exceptions.ApplicationException ex)
                {
                    throw new SweepCreatorException("SweepCreator failed to create sweep", ex,
                        ErrorCode.kSweepCreatorFailure);
                }
            }
            catch (SweepCreatorException ex)
            {
                // Only the wrapped exceptions are reported here; other exception types propagate
                // without this report.
                _logWriter.ReportError(sweep.Id, ex.ErrorCode, ex.Message);
                throw;
            }
            finally
            {
                // Runs on success and failure alike, so the failures log is always closed and the
                // feature is always reported as finished.
                _creatorFailuresProcessor.EndLog();
                _logWriter.ReportObjectFinishedCreating(feature.Id);
            }
        }
    }
}
