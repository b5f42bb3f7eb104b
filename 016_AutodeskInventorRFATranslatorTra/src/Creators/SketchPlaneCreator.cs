/*
 * Builds Revit sketch planes from planar components. The PlanarEntity overload handles three
 * cases. A planar face becomes a Revit face and a sketch plane on it, flipped when its normal
 * disagrees with the component's. A reference plane is created, and a sketch plane is made from
 * its element id. Any other entity, and any face whose Revit face cannot be created, falls back to
 * a sketch plane on the entity's bare geometric plane through the Plane overload. Errors become
 * SketchPlaneCreatorException with ErrorCreatingSketchPlane, and the entity overload also logs
 * them under the entity id.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using ErrorCode = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions.ErrorCode;
using Exceptions = Autodesk.Revit.Exceptions;
using PlanarFace = Autodesk.Inventor.RFATranslator.Translate.Component.PlanarFace;
using Plane = Autodesk.Inventor.RFATranslator.Translate.Component.Plane;
using ReferencePlane = Autodesk.Inventor.RFATranslator.Translate.Component.ReferencePlane;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
  internal class SketchPlaneCreator : ISketchPlaneCreator
  {
    private readonly ElementManager _elementManager;
    private readonly IRevitObjectFactory _revitObjectFactory;
    private readonly IReferencePlaneCreator _referencePlaneCreator;
    private readonly IPlanarFaceCreator _planarFaceCreator;
    private readonly IPlaneCreator _planeCreator;
    private readonly ICreatorLogWriter _logWriter;

    public SketchPlaneCreator(ElementManager elementManager, IRevitObjectFactory revitObjectFactory,
      IReferencePlaneCreator referencePlaneCreator, IPlanarFaceCreator planarFaceCreator,
      IPlaneCreator planeCreator, ICreatorLogWriter logWriter)
    {
      _elementManager = elementManager;
      _revitObjectFactory = revitObjectFactory;
      _referencePlaneCreator = referencePlaneCreator;
      _planarFaceCreator = planarFaceCreator;
      _planeCreator = planeCreator;
      _logWriter = logWriter;
    }

    public SketchPlane Create(PlanarEntity planarEntity)
    {
      try
      {
        try
        {
          if (planarEntity is PlanarFace)
          {
            try
            {
              // Planar Face
              var face = planarEntity as PlanarFace;
              var revitPlanarFace = _planarFaceCreator.Create(face);

              // The factory receives the created face through an 'as' cast to the Revit PlanarFace
              // type.
              var sketchPlane = _revitObjectFactory.NewSketchPlane(revitPlanarFace as Autodesk.Revit.DB.PlanarFace);

              // validate that the sketch plane normal is correct
              var entityNormal = face.Plane.Normal.Normalize();
              var planeNormal = sketchPlane.GetPlane().Normal;
              Component.Vector planeVector = new Component.Vector()
              {
                X = planeNormal.X,
                Y = planeNormal.Y,
                Z = planeNormal.Z,
              };

              var sketchPlaneNormal = planeVector.Normalize();

              if (!entityNormal.IsEqualTo(sketchPlaneNormal))
              {
                _revitObjectFactory.FlipSketchPlane(sketchPlane);
              }

              return sketchPlane;
            }
            catch (PlanarFaceCreatorException)
            {
              // can't use this face - try to create a base description plane 
              // and then reference it in the sketch
            }
          }
          else if (planarEntity is ReferencePlane)
          {
            // Reference Plane 
            var referencePlane = _referencePlaneCreator.Create(planarEntity as ReferencePlane);
            return _revitObjectFactory.NewSketchPlane(referencePlane.Id);
          }

          // Reached for entities that are neither a face nor a reference plane. It is also reached
          // for a face whose Revit face could not be built, because that
          // PlanarFaceCreatorException is caught inside the face branch and not rethrown.
          return Create(planarEntity.Plane);
        }
        catch (PlanarFaceCreatorException ex)
        {
          throw new SketchPlaneCreatorException("SketchPlaneCreator.Create failed to find based face",
            ex, ErrorCode.ErrorCreatingSketchPlane);
        }
        catch (ReferencePlaneCreatorException ex)
        {
          throw new SketchPlaneCreatorException("SketchPlaneCreator.Create failed to create reference plane",
            ex, ErrorCode.ErrorCreatingSketchPlane);
        }
        catch (TransactionFailException ex)
        {
          throw new SketchPlaneCreatorException("SketchPlaneCreator.Create Revit API failed",
            ex, ErrorCode.ErrorCreatingSketchPlane);
        }
        catch (Exceptions.ApplicationException ex)
        {
          throw new SketchPlaneCreatorException("SketchPlaneCreator.Create Revit API failed",
            ex, ErrorCode.ErrorCreatingSketchPlane);
        }
      }
      catch (SketchPlaneCreatorException ex)
      {
        // The Plane overload also throws SketchPlaneCreatorException, so a failing fallback is
        // logged here under the entity id.
        _logWriter.ReportError(planarEntity.Id, ex.ErrorCode, ex.Message);
        throw;
      }
    }

    /// <summary>
    /// Builds a geometric plane with the plane creator, then a sketch plane on it. It wraps the
    /// plane creator's and Revit's errors but does not log them; only the entity overload does that
    /// when it calls this method.
    /// </summary>
    public SketchPlane Create(Plane plane)
    {
      try
      {
        var geometryPlane = _planeCreator.Create(plane);
        return _revitObjectFactory.NewSketchPlane(geometryPlane);
      }
      catch (PlaneCreatorException ex)
      {
        throw new SketchPlaneCreatorException("SketchPlaneCreator.Create failed to create plane geometry",
          ex, ErrorCode.ErrorCreatingSketchPlane);
      }
      catch (TransactionFailException ex)
      {
        throw new SketchPlaneCreatorException("SketchPlaneCreator.Create Revit API failed",
          ex, ErrorCode.ErrorCreatingSketchPlane);
      }
      catch (Exceptions.ApplicationException ex)
      {
        throw new SketchPlaneCreatorException("SketchPlaneCreator.Create Revit API failed",
          ex, ErrorCode.ErrorCreatingSketchPlane);
      }
    }
  }
}
