/*
 * Turns a sketch component into a Revit sketch plane, building it at most once per sketch id.
 * Create returns the plane already registered under the sketch id when there is one. Otherwise it
 * builds the plane from the sketch's plane element or, if the sketch has none, from the sketch's
 * own plane, registers it, and creates a reference curve on it for each reference entity. Failures
 * are logged under the sketch id and rethrown as SketchCreatorException.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using Element = Autodesk.Inventor.RFATranslator.Translate.Component.Element;
using Sketch = Autodesk.Inventor.RFATranslator.Translate.Component.Sketch;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
  internal class SketchCreator : ISketchCreator
  {
    private readonly ElementManager _elementManager;
    private readonly IRevitElementManager _revitElementManager;
    private readonly ISketchPlaneCreator _sketchPlaneCreator;
    private readonly IReferenceCurveCreator _referenceCurveCreator;
    private readonly ICreatorLogWriter _logWriter;
    private readonly RevitFailuresProcessor _creatorFailuresProcessor;

    public SketchCreator(ElementManager elementManager, IRevitElementManager revitElementManager,
      ISketchPlaneCreator sketchPlaneCreator, IReferenceCurveCreator referenceCurveCreator,
      ICreatorLogWriter logWriter, RevitFailuresProcessor creatorFailuresProcessor)
    {
      _elementManager = elementManager;
      _revitElementManager = revitElementManager;
      _sketchPlaneCreator = sketchPlaneCreator;
      _referenceCurveCreator = referenceCurveCreator;
      _logWriter = logWriter;
      _creatorFailuresProcessor = creatorFailuresProcessor;
    }

    public SketchPlane Create(Sketch sketch)
    {
      var sketchId = sketch.Id;
      // A sketch shared by several features therefore gets one sketch plane, and its reference
      // curves are created only once. This early return also happens before any failure logger is
      // opened.
      var sketchPlane = _revitElementManager.FindSketchPlane(sketchId);
      if (sketchPlane != null)
      {
        return sketchPlane;
      }

      var revitFailuresLogger = new RevitFailuresLogger(sketchId, _logWriter);
      _creatorFailuresProcessor.StartLog(revitFailuresLogger);

      try
      {
        try
        {
          // A sketch with a plane element uses that element as a PlanarEntity; a sketch with
          // InvalidId falls back to its own Plane value.
          if (sketch.SketchPlaneId != Element.InvalidId)
          {
            // sketch plane from native sketch
            var plane = _elementManager.FindElement(sketch.SketchPlaneId) as PlanarEntity;
            sketchPlane = _sketchPlaneCreator.Create(plane);
          }
          else
          {
            // sketch plane from temporary plane
            sketchPlane = _sketchPlaneCreator.Create(sketch.Plane);
          }
        }
        catch (SketchPlaneCreatorException ex)
        {
          throw new SketchCreatorException("Failed to create sketch plane", ex, ex.ErrorCode);
        }

        // Registered before the reference curves are created. If a reference curve fails, the
        // plane stays registered, and a later call for the same sketch returns it without retrying
        // the curves.
        _revitElementManager.RegisterSketchPlane(sketchId, sketchPlane);

        try
        {
          // create Reference Entities
          foreach (var referenceEntity in sketch.ReferenceEntities)
          {
            _referenceCurveCreator.Create(referenceEntity, sketchPlane);
          }
        }
        catch (ReferenceCurveCreatorException ex)
        {
          // Carries the inner exception's error code rather than a sketch-specific one, as the
          // sketch-plane branch does.
          throw new SketchCreatorException("Failed to create sketch entity", ex, ex.ErrorCode);
        }

        return sketchPlane;
      }
      catch (SketchCreatorException ex)
      {
        // Both wrapped failures are logged once under the sketch id, then rethrown to the calling
        // creator.
        _logWriter.ReportError(sketchId, ex.ErrorCode, ex.Message);
        throw;
      }
      finally
      {
        _creatorFailuresProcessor.EndLog();
      }
    }
  }
}
