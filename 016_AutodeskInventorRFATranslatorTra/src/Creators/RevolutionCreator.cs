/*
 * Translates one revolve feature into Revit revolution forms and combines them into a single
 * element. Create turns the feature's sketch into a sketch plane through the sketch creator and
 * builds one bound axis line from the axis sketch line. For each profile it then builds a Revit
 * revolution, links the start and end angles to family parameters, and collects the revolution's
 * profile curves and axis model curve. After every profile is built, the collected curves are
 * aligned to the source profile references and to the axis reference curve in one dimensioning
 * view, and the revolutions are combined. Revit failures raised during the call go to a logger
 * keyed by the feature id, which is opened at the start and closed in the finally block.
 */
using System.Collections.Generic;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using Element = Autodesk.Inventor.RFATranslator.Translate.Component.Element;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using Exceptions = Autodesk.Revit.Exceptions;
using Revolution = Autodesk.Inventor.RFATranslator.Translate.Component.Revolution;
using Sketch = Autodesk.Inventor.RFATranslator.Translate.Component.Sketch;
using Line = Autodesk.Revit.DB.Line;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
  internal class RevolutionCreator : IFeatureCreator
  {
    private ElementManager _elementManager;
    private IRevitElementManager _revitElementManager;
    private IRevitObjectFactory _revitObjectFactory;
    private IRevitParameterUtil _revitParameterUtil;
    private IRevitViewUtil _revitViewUtil;
    private ISketchCreator _sketchCreator;
    private IProfileCreator _profileCreator;
    private IProfileReferenceCreator _profileReferenceCreator;
    private ICreatorLogWriter _logWriter;
    private RevitFailuresProcessor _creatorFailuresProcessor;

    /// <summary>
    /// Passes the feature's start and end angles to the factory unchanged. A subtract operation
    /// gives a void (isSolid false), and every other operation gives a solid. Revit transaction and
    /// application errors are rethrown as RevolutionCreatorException with ErrorCreatingRevolution,
    /// so the single catch in Create logs them.
    /// </summary>
    private Autodesk.Revit.DB.Revolution CreateRevolution(SketchPlane sketchPlane, CurveArrArray profile, Line axis,
      Revolution revolution)
    {
      var startAngle = revolution.Definition.StartAngle;
      var endAngle = revolution.Definition.EndAngle;
      var isSolid = (revolution.Operation != Feature.OperationType.Subtract);

      try
      {
        return _revitObjectFactory.NewRevolution(sketchPlane, profile, axis, startAngle, endAngle, isSolid);
      }
      catch (TransactionFailException ex)
      {
        throw new RevolutionCreatorException("Revit API failed to create revolution",
          ex, ErrorDefinitions.ErrorCode.ErrorCreatingRevolution);
      }
      catch (Exceptions.ApplicationException ex)
      {
        throw new RevolutionCreatorException("Revit API failed to create revolution",
          ex, ErrorDefinitions.ErrorCode.ErrorCreatingRevolution);
      }
    }

    /// <summary>
    /// Links nothing when the feature has no parameter for this angle, that is when paramId equals
    /// Element.InvalidId. Otherwise it finds the family parameter registered under paramId and
    /// associates the given built-in parameter of the revolution with it. The same method serves
    /// both the start angle and the end angle.
    /// </summary>
    private void CreateRevolutionParameter(uint paramId, BuiltInParameter builtInParam, Autodesk.Revit.DB.Revolution revitRevolution)
    {
      if (paramId != Element.InvalidId)
      {
        var revitRevolutionStartAngle = _revitElementManager.FindFamilyParameter(paramId);
        _revitParameterUtil.AssociateElementParameterToFamilyParameter(revitRevolution, builtInParam,
          revitRevolutionStartAngle);
      }
    }

    public RevolutionCreator(ElementManager elementManager, IRevitElementManager revitElementManager,
      IRevitObjectFactory revitObjectFactory, IRevitParameterUtil revitParameterUtil, IRevitViewUtil revitViewUtil,
      ISketchCreator sketchCreator, IProfileCreator profileCreator, IProfileReferenceCreator profileReferenceCreator,
      ICreatorLogWriter logWriter, RevitFailuresProcessor creatorFailuresProcessor)
    {
      _elementManager = elementManager;
      _revitElementManager = revitElementManager;
      _revitObjectFactory = revitObjectFactory;
      _revitParameterUtil = revitParameterUtil;
      _revitViewUtil = revitViewUtil;
      _sketchCreator = sketchCreator;
      _profileCreator = profileCreator;
      _profileReferenceCreator = profileReferenceCreator;
      _logWriter = logWriter;
      _creatorFailuresProcessor = creatorFailuresProcessor;
    }

    public CombinableElement Create(Feature feature)
    {
      var revolution = feature as Revolution;

      var revitFailuresLogger = new RevitFailuresLogger(revolution.Id, _logWriter);
      // Revit failures from here on are attributed to this feature. EndLog in the finally block
      // closes the log on every exit, including rethrows.
      _creatorFailuresProcessor.StartLog(revitFailuresLogger);

      try
      {
        var sketch = _elementManager.FindElement<Sketch>(revolution.SketchId);

        SketchPlane sketchPlane = null;
        try
        {
          sketchPlane = _sketchCreator.Create(sketch);
        }
        catch (SketchCreatorException ex)
        {
          throw new RevolutionCreatorException("sketch creator failed", ex,
            ErrorDefinitions.ErrorCode.ErrorCreatingRevolution);
        }

        // Accumulators filled once per profile. The revolutions array is combined at the end,
        // profileCurves feeds the profile alignment, and axisModelCurves feeds the axis alignment.
        var revolutions = _revitObjectFactory.NewCombineElementArray();
        var profileCurves = new List<Curve>();
        var axisModelCurves = new List<ModelCurve>();

        try
        {
          // Axis
          var axisEntity = _elementManager.FindElement<SketchLine>(revolution.AxisEntityId);
          // Built once from the axis sketch line's start and end points and shared by every
          // profile's revolution.
          var axis = _revitObjectFactory.NewLineBound(
              _revitObjectFactory.NewXYZ(axisEntity.StartPoint.X, axisEntity.StartPoint.Y, axisEntity.StartPoint.Z),
              _revitObjectFactory.NewXYZ(axisEntity.EndPoint.X, axisEntity.EndPoint.Y, axisEntity.EndPoint.Z));

          foreach (var profile in revolution.Profiles)
          {
            var revitProfile = _profileCreator.Create(profile);

            var revitRevolution = CreateRevolution(sketchPlane, revitProfile, axis, revolution);

            // Visibility is only turned off for solids; a void revolution from a subtract
            // operation keeps its default visibility even when the feature is hidden.
            if ((revolution.Operation != Feature.OperationType.Subtract) && (!revolution.Visible))
            {
              _revitObjectFactory.SetElementInvisible(revitRevolution);
            }

            // Failures while linking the angle parameters are only reported, not rethrown. The
            // revolution is still appended and combined, with its angles left unlinked.
            try
            {
              // Start Angle
              CreateRevolutionParameter(revolution.Definition.GetStartAngleParamId(),
                BuiltInParameter.REVOLUTION_START_ANGLE, revitRevolution);

              // End Angle
              CreateRevolutionParameter(revolution.Definition.GetEndAngleParamId(),
                BuiltInParameter.REVOLUTION_END_ANGLE, revitRevolution);
            }
            catch (TransactionFailException ex)
            {
              _logWriter.ReportError(feature.Id, ErrorDefinitions.ErrorCode.FailedToSetParameterToElement, ex.Message);
            }
            catch (Exceptions.ApplicationException ex)
            {
              _logWriter.ReportError(feature.Id, ErrorDefinitions.ErrorCode.FailedToSetParameterToElement, ex.Message);
            }

            revolutions.Append(revitRevolution);

            // Curves are read back from the created revolution's own sketch, so the later
            // alignment works with references to the Revit geometry rather than the input profile.
            foreach (CurveArray curveArray in revitRevolution.Sketch.Profile)
            {
              foreach (Curve curve in curveArray)
              {
                profileCurves.Add(curve);
              }
            }
            axisModelCurves.Add(revitRevolution.Axis);
          }
        }
        catch (ProfileCreatorException ex)
        {
          throw new RevolutionCreatorException("profile creator failed",
            ex, ErrorDefinitions.ErrorCode.ErrorCreatingRevolution);
        }

        // The view is chosen by the sketch plane's normal. The profile alignments and the axis
        // alignments are all created in this one view.
        var view = _revitViewUtil.GetDimensioningViewByNormalDirection(sketchPlane.GetPlane().Normal);
        foreach (var profile in revolution.Profiles)
        {
          try
          {
            // Each source profile receives the curves of all revolutions, not only the curves of
            // the revolution built from it.
            _profileReferenceCreator.Create(profile, profileCurves, view);

          }
          catch (ProfileReferenceCreatorException ex)
          {
            throw new RevolutionCreatorException("failed to align profile", 
              ex, ErrorDefinitions.ErrorCode.ErrorCreatingRevolution);
          }
        }

        try
        {
          // Each revolution's axis model curve is aligned to the reference curve registered under
          // the axis entity id, so every axis stays tied to that one reference.
          var referenceCurve = _revitElementManager.FindReferenceCurve(revolution.AxisEntityId);
          foreach (var axisCurve in axisModelCurves)
          {
            _revitObjectFactory.NewAlignment(view, referenceCurve.GeometryCurve.Reference,
              axisCurve.GeometryCurve.Reference);
          }
        }
        catch (TransactionFailException ex)
        {
          throw new RevolutionCreatorException("failed to align axis curve",
            ex, ErrorDefinitions.ErrorCode.ErrorCreatingRevolution);
        }
        catch (Exceptions.ApplicationException ex)
        {
          throw new RevolutionCreatorException("failed to align axis curve",
            ex, ErrorDefinitions.ErrorCode.ErrorCreatingRevolution);
        }

        try
        {
          // With two profiles, for example, two revolutions are combined here into the one
          // CombinableElement that is returned.
          return _revitObjectFactory.CombineElements(revolutions);
        }
        catch (TransactionFailException ex)
        {
          throw new RevolutionCreatorException("failed to combine result", ex,
            ErrorDefinitions.ErrorCode.ErrorCreatingRevolution);
        }
        catch (Exceptions.ApplicationException ex)
        {
          throw new RevolutionCreatorException("failed to combine result", ex,
            ErrorDefinitions.ErrorCode.ErrorCreatingRevolution);
        }
      }
      catch (RevolutionCreatorException ex)
      {
        // Only RevolutionCreatorException is logged here before it is rethrown; other exception
        // types propagate unlogged but still pass through the finally block.
        _logWriter.ReportError(revolution.Id, ex.ErrorCode, ex.Message);
        throw;
      }
      finally
      {
        _creatorFailuresProcessor.EndLog();
        // Reported whether creation succeeded or failed.
        _logWriter.ReportObjectFinishedCreating(feature.Id);
      }
    }
  }
}
