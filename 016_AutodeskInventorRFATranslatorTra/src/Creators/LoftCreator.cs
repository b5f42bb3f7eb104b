/*
 * Turns a loft feature into a Revit loft form by building one reference loop per section or
 * profile and passing the loops, in order, to the factory's loft call. For an edge-loop section,
 * each edge becomes a reference curve on its own sketch plane fitted by GetPlane. For a
 * profile-and-sketch section, every profile's curves become model curves on that section's sketch
 * plane, with one loop per profile. The call runs inside a failure log keyed to the loft id.
 * LoftCreatorException from any stage is reported and rethrown, and the log is closed and
 * completion reported in every case.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
using System;
using System.Linq;
using ErrorDefinition = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using Plane = Autodesk.Revit.DB.Plane;
using Sketch = Autodesk.Inventor.RFATranslator.Translate.Component.Sketch;
using Arc = Autodesk.Revit.DB.Arc;
using Line = Autodesk.Revit.DB.Line;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class LoftCreator : IFeatureCreator
    {
        private IRevitObjectFactory _revitObjectFactory;
        private ElementManager _elementManager;
        private ISketchCreator _sketchCreator;
        private IProfileCreator _profileCreator;
        /// <summary>
        /// Supplies a curve creator matched to each edge's geometry type for edge-loop sections.
        /// </summary>
        private ICurveCreatorFactory _creatorFactory;
        private ICreatorLogWriter _logWriter;
        private RevitFailuresProcessor _creatorFailuresProcessor;

        public LoftCreator(ElementManager elementManager, IRevitObjectFactory revitObjectFactory, ISketchCreator sketchCreator, IProfileCreator profileCreator, ICreatorLogWriter logWriter, RevitFailuresProcessor creatorFailuresProcessor, ICurveCreatorFactory creatorFactory)
        {
            _revitObjectFactory = revitObjectFactory;
            _elementManager = elementManager;
            _sketchCreator = sketchCreator;
            _profileCreator = profileCreator;
            _creatorFactory = creatorFactory;
            _logWriter = logWriter;
            _creatorFailuresProcessor = creatorFailuresProcessor;
        }


        /// <summary>
        /// Makes the Revit loft form from the collected loops and turns Revit transaction and API
        /// failures into LoftCreatorException with the LoftCreatorFailed code.
        /// </summary>
        private Form CreateLoft(ReferenceArrayArray profiles, Loft loft)
        {
            // A cut operation makes a void loft; every other operation makes a solid one.
            bool isSolid = loft.Operation != Feature.OperationType.kCutOperation;
            try
            {
                return _revitObjectFactory.NewLoft(profiles, isSolid);
            }
            catch (TransactionFailException revitTransactionFailException)
            {
                throw new LoftCreatorException("loft creation transaction failed", revitTransactionFailException, ErrorDefinition.ErrorCode.LoftCreatorFailed);
            }
            catch (ApplicationException revitApplicationException)
            {
                throw new LoftCreatorException("failed to create loft via Revit API", revitApplicationException, ErrorDefinition.ErrorCode.LoftCreatorFailed);
            }
        }


        /// <summary>
        /// Fits a plane to a single curve so it can be drawn on its own sketch plane. Both branches
        /// pass NewPlane a direction perpendicular to the curve, then a point on it.
        /// </summary>
        Plane GetPlane(Curve curve)
        {
            if (curve is Line)
            {
                var line = curve as Line;
                // Crossing with the Z axis gives a vector perpendicular to the line, for example
                // direction (1, 0, 0) gives (0, -1, 0).
                var v1 = line.Direction.CrossProduct(new XYZ(0, 0, 1));
                var angle = line.Direction.AngleTo(v1);
                // A line parallel to Z crosses Z to zero, so the Y axis is used instead: direction
                // (0, 0, 1) crossed with (0, 1, 0) gives (-1, 0, 0).
                if (v1.IsZeroLength())
                {
                    v1 = line.Direction.CrossProduct(new XYZ(0, 1, 0));
                }
                return _revitObjectFactory.NewPlane(v1, line.Origin);
            }
            else if (curve is Arc)
            {
                // An arc already lies in a plane, given by its normal and centre.
                var arc = curve as Arc;
                return _revitObjectFactory.NewPlane(arc.Normal, arc.Center);
            }

            // Only lines and arcs are handled; any other curve ends the loft with this error,
            // which Create reports before rethrowing.
            throw new LoftCreatorException("Unknown edge type in loft", ErrorDefinition.ErrorCode.LoftCreatorFailed);

        }


        /// <summary>
        /// Creates a Revit loft with a list of profiles
        /// </summary>
        /// <param name="feature">a loft feature</param>
        /// <returns>the created Revit loft.</returns>
        public CombinableElement Create(Feature feature)
        {
            Loft loft = feature as Loft;
            // One ReferenceArray is appended per edge loop and per profile, so there can be more
            // loops than sections.
            var revitProfiles = new ReferenceArrayArray();
            RevitFailuresLogger revitFailuresLogger = new RevitFailuresLogger(loft.Id, _logWriter);
            _creatorFailuresProcessor.StartLog(revitFailuresLogger);
            try
            {
                foreach (var edge in loft.Sections)
                {
                    ReferenceArray loop = new ReferenceArray();
                    // Sections that are neither EdgeLoop nor ProfileAndSketch add no loop.
                    if (edge is EdgeLoop)
                    {                      
                            foreach (var geometry in (edge as EdgeLoop).Edges)
                            {
                                Curve rcurve = _creatorFactory.GetCurveCreator(geometry.Type).Create(geometry);
                                // Each edge gets its own sketch plane fitted to that curve, so the
                                // edges of one loop are not forced onto a common plane.
                                var plane = GetPlane(rcurve);
                                SketchPlane sketchPlane = _revitObjectFactory.NewSketchPlane(plane);

                                ModelCurve cm = _revitObjectFactory.NewReferenceCurve(rcurve, sketchPlane);
                                loop.Append(new Reference(cm));
                            }

                            revitProfiles.Append(loop);
                    }
                    else if (edge is ProfileAndSketch)
                    {
                        var pas = edge as ProfileAndSketch;
                        // The section's sketch is looked up by id and its sketch plane is created,
                        // and every profile of the section is drawn on it.
                        var sketch = _elementManager.FindElement((pas.SketchId)) as Sketch;
                        var sketchPlane = _sketchCreator.Create(sketch);
                        var plane = sketchPlane.GetPlane();
                        foreach (var profile in pas.Profiles)
                        {
                            loop = new ReferenceArray();
                            // A profile may come back as several curve arrays; all of their curves
                            // go into the same loop.
                            var curveArrArray = _profileCreator.Create(profile);
                            foreach (var item in curveArrArray)
                            {
                                foreach (Curve curve in item as CurveArray)
                                {
                                    ModelCurve cm = _revitObjectFactory.NewModelCurve(curve, sketchPlane);
                                    loop.Append(new Reference(cm));
                                }
                            }

                            // A new loop is started for each profile, so each append adds only
                            // that profile's curves.
                            revitProfiles.Append(loop);
                        }

                    }
                }

                var operation = loft.Operation;
                var revitLoft = CreateLoft(revitProfiles, loft);
                // Only solid lofts are hidden; an invisible cut keeps the visibility it was
                // created with.
                if (loft.Operation != Feature.OperationType.kCutOperation && !loft.Visible)
                {
                    _revitObjectFactory.SetElementInvisible(revitLoft);
                }
                return revitLoft;

            }
            catch (LoftCreatorException loftCreatorException)
            {
                // Only LoftCreatorException, including the one from GetPlane, is reported; other
                // exception types propagate unreported but still reach the finally block.
                _logWriter.ReportError(loft.Id, loftCreatorException.ErrorCode, loftCreatorException.Message);
                throw;
            }
            finally
            {
                _creatorFailuresProcessor.EndLog();
                _logWriter.ReportObjectFinishedCreating(feature.Id);
            }
        }
    }
}
