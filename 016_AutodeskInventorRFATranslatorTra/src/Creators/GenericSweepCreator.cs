/*
 * Builds one Revit element from a sweep feature by resolving the sweep's sketch plane and path,
 * moving every profile onto the profile reference plane, and making one Revit sweep per
 * transformed profile along that shared path. Each new sweep's profile sketch curves and 3D path
 * curves go to the reference creators together with the source profile and path. All the sweeps
 * are then combined into a single element. The call runs inside a failure log keyed to the sweep
 * id, and known creator and Revit failures are rewrapped as SweepCreatorException, reported, and
 * rethrown.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;
using System.Linq;
using ErrorDefinition = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using Sketch = Autodesk.Inventor.RFATranslator.Translate.Component.Sketch;
using Sweep = Autodesk.Inventor.RFATranslator.Translate.Component.Sweep;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    /// <summary>
    /// Adds a sketch utility and a sweep profile creator to SweepCreator; the factory, view
    /// utility, path, sketch and reference creators, log writer and failures processor it uses are
    /// base-class members.
    /// </summary>
    class GenericSweepCreator : SweepCreator
    {
        private IRevitSketchUtil _revitSketchUtil;
        private ISweepProfileCreator _sweepProfileCreator;

        public GenericSweepCreator(ElementManager elementMgr, IRevitObjectFactory revitObjectFactory, 
            IRevitViewUtil revitViewUtil, IRevitSketchUtil revitSketchUtil, IPathCreator pathCreator, ISketchCreator sketchCreator, ISweepProfileCreator sweepProfileCreator,
            IProfileReferenceCreator profileReferenceCreator, IPathReferenceCreator pathReferenceCreator, ICreatorLogWriter logWriter, RevitFailuresProcessor creatorFailuresProcessor)
            : base(elementMgr, revitObjectFactory, revitViewUtil, pathCreator, sketchCreator, profileReferenceCreator, pathReferenceCreator, logWriter, creatorFailuresProcessor)
        {
            _revitSketchUtil = revitSketchUtil;
            _sweepProfileCreator = sweepProfileCreator;
        }


        /// <summary>
        /// Returns the combined element of all sweeps made for the feature, whose operation decides
        /// whether they are solids or voids.
        /// </summary>
        public override CombinableElement Create(Feature feature)
        {
            Sweep sweep = feature as Sweep;
            // Revit failures raised from here until EndLog in the finally block are logged against
            // this sweep's id.
            RevitFailuresLogger revitFailuresLogger = new RevitFailuresLogger(sweep.Id, _logWriter);
            _creatorFailuresProcessor.StartLog(revitFailuresLogger);
            try
            {
                try
                {
                    // Only a cut operation yields voids; every other operation makes solid sweeps.
                    bool isSolid = sweep.Operation != Feature.OperationType.kCutOperation;
                    ProfilePlaneLocation profilePlaneLoation = GetProfileLocation(sweep.ProfilePlaneLocation);
                    SketchPlane sketchPlane = _sketchCreator.Create(_elementMgr.FindElement<Sketch>(sweep.SketchId));
                    ReferenceArray path = _pathCreator.Create(sweep.Path);
                    CombinableElementArray sweepContainer = _revitObjectFactory.NewCombineElementArray();
                    // The dimensioning view is picked once, from the sketch plane normal, and
                    // shared by every profile reference call in the loop.
                    View dimensionView = _revitViewUtil.GetDimensioningViewByNormalDirection(sketchPlane.GetPlane().Normal);
                    Matrix profileRefPlaneTransformation = CalculateProfileRefPlaneTransformation(sweep);
                    // Each profile is transformed by the matrix computed from the sweep before
                    // being turned into a Revit sweep profile.
                    IEnumerable<Profile> profiles = TransformProfiles(sweep.Profiles, profileRefPlaneTransformation);
                    // i tracks the loop position so the reference creator gets the untransformed
                    // source profile at the same index. The pairing holds only while
                    // TransformProfiles yields one profile per input, in input order.
                    int i = -1;
                    foreach (Profile profile in profiles)
                    {
                        ++i;
                        SweepProfile sweepProfile = _sweepProfileCreator.Create(profile);
                        var revitSweep = _revitObjectFactory.NewSweep(path, sweepProfile, sweep.ProfileLocationCurveIndex, profilePlaneLoation, isSolid);
                        sweepContainer.Append(revitSweep);
                        // Only solid sweeps are hidden; an invisible cut keeps the visibility it
                        // was created with.
                        if (sweep.Operation != Feature.OperationType.kCutOperation && !sweep.Visible)
                        {
                            _revitObjectFactory.SetElementInvisible(revitSweep);
                        }
                        // Profile references are built against the curves Revit placed in this
                        // sweep's own profile sketch, not against the curves passed in.
                        IEnumerable<Curve> _profileCurves = _revitSketchUtil.GetSketchCurves(revitSweep.ProfileSketch);
                        _profileReferenceCreator.Create(sweep.Profiles.ElementAt(i), _profileCurves, dimensionView);
                        // Each sweep has its own Path3d, so path references are created once per
                        // sweep even though the source path is the same.
                        IEnumerable<Curve> _pathCurves = _revitSketchUtil.GetPath3dCurves(revitSweep.Path3d);
                        _pathReferenceCreator.Create(sweep.Path, _pathCurves);
                    }

                    // Example: a sweep with two profiles yields two Revit sweeps that share one
                    // path, and they are combined here into a single element.
                    return _revitObjectFactory.CombineElements(sweepContainer);
                }
                catch (SketchCreatorException sketchCreatorException)
                {
                    // Every known failure is wrapped with the same SweepCreatorFailed code; only
                    // the message tells which stage failed.
                    throw new SweepCreatorException("SweepCreator failed to create sketch plane", sketchCreatorException, ErrorDefinition.ErrorCode.SweepCreatorFailed);
                }
                catch (ProfileReferenceCreatorException profileReferenceCreatorException)
                {
                    throw new SweepCreatorException("SweepCreator failed to create profile reference", profileReferenceCreatorException, ErrorDefinition.ErrorCode.SweepCreatorFailed);
                }
                catch (PathReferenceCreatorException pathReferenceCreatorException)
                {
                    throw new SweepCreatorException("SweepCreator failed to create path reference", pathReferenceCreatorException, ErrorDefinition.ErrorCode.SweepCreatorFailed);
                }
                catch (TransactionFailException transactionFailedException)
                {
                    throw new SweepCreatorException("SweepCreator failed to create sweep", transactionFailedException, ErrorDefinition.ErrorCode.SweepCreatorFailed);
                }
                catch (Autodesk.Revit.Exceptions.ApplicationException revitApplicationException)
                {
                    throw new SweepCreatorException("SweepCreator failed to create sweep", revitApplicationException, ErrorDefinition.ErrorCode.SweepCreatorFailed);
                }
            }
            catch (SweepCreatorException sweepCreatorException)
            {
                // Only SweepCreatorException is reported here; other exception types leave without
                // a ReportError call but still pass through the finally block.
                _logWriter.ReportError(sweep.Id, sweepCreatorException.ErrorCode, sweepCreatorException.Message);
                throw;
            }
            finally
            {
                // Runs on success and on failure, so the failure log is closed and the feature is
                // reported as finished either way.
                _creatorFailuresProcessor.EndLog();
                _logWriter.ReportObjectFinishedCreating(feature.Id);
            }
        }
    }
}
