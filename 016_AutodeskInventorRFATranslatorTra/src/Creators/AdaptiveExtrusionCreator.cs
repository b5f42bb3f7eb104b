/*
 * Builds a Revit form from a translated Extrusion feature. Create resolves the feature's sketch to
 * a sketch plane and makes a second sketch plane shifted along its normal by the start offset. It
 * draws each profile's curves on that plane as model curves and turns each profile into a form
 * through CreateExtrusionForm. Each form's start and end faces are aligned to reference planes,
 * profile references are added in a dimensioning view, and all forms are combined into one
 * element. A failures log stays open for the whole run and is closed in every outcome.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;
using Extrusion = Autodesk.Inventor.RFATranslator.Translate.Component.Extrusion;
using Sketch = Autodesk.Inventor.RFATranslator.Translate.Component.Sketch;
using ReferencePlane = Autodesk.Revit.DB.ReferencePlane;
using Plane = Autodesk.Revit.DB.Plane;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
	internal class AdaptiveExtrusionCreator : ExtrusionCreator
	{
		/// <summary>
		/// Extrudes one profile along the sketch plane normal by the distance between the
		/// definition's start and end offsets. Both Revit-side failure kinds are rewrapped as
		/// ExtrusionCreatorException, so Create's handler reports them.
		/// </summary>
		private Form CreateExtrusionForm(SketchPlane sketchPlane, ReferenceArray profile, Extrusion extrusion)
		{
			double startOffset = extrusion.Definition.StartOffset;
			// Example: StartOffset 2 and EndOffset 5 give a length of 3, so a normal of (0,0,1)
			// gives the direction vector (0,0,3); a negative length reverses the direction.
			double extrusionLength = extrusion.Definition.EndOffset - startOffset;
			XYZ extrusionDirection = sketchPlane.GetPlane().Normal.Multiply(extrusionLength);
			// Only a CUT operation produces a non-solid form; every other operation gives a solid
			// one.
			bool isSolid = Feature.OperationType.CUT != extrusion.Operation;
			Form result;
			try
			{
				result = this._revitObjectFactory.NewExtrusionForm(sketchPlane, profile, extrusionDirection, isSolid);
			}
			catch (TransactionFailException ex)
			{
				throw new ExtrusionCreatorException("failed to create extrusion via Revit API", ex, ErrorCode.TRANSLATION_UNEXPECTED_ERROR);
			}
			catch (Autodesk.Revit.Exceptions.ApplicationException ex2)
			{
				throw new ExtrusionCreatorException("failed to create extrusion via Revit API", ex2, ErrorCode.TRANSLATION_UNEXPECTED_ERROR);
			}
			return result;
		}

		public AdaptiveExtrusionCreator(ElementManager elementManager, IRevitElementManager revitElementManager, IRevitObjectFactory revitObjectFactory, IRevitParameterUtil revitParameterUtil, IRevitViewUtil revitViewUtil, ISketchCreator sketchCreator, IProfileCreator profileCreator, IProfileReferenceCreator profileReferenceCreator, IReferencePlaneCreator referencePlaneCreator, ICreatorLogWriter logWriter, RevitFailuresProcessor creatorFailuresProcessor) : base(elementManager, revitElementManager, revitObjectFactory, revitParameterUtil, revitViewUtil, sketchCreator, profileCreator, profileReferenceCreator, referencePlaneCreator, logWriter, creatorFailuresProcessor)
		{
		}

		public override CombinableElement Create(Feature feature)
		{
			// feature must be an Extrusion, because the cast result is used on the next line
			// without a null check.
			Extrusion extrusion = feature as Extrusion;
			RevitFailuresLogger failuresLogger = new RevitFailuresLogger(extrusion.Id, this._logWriter);
			// Revit failures raised from here on are collected under this extrusion's id until
			// EndLog runs in the finally block.
			this._creatorFailuresProcessor.StartLog(failuresLogger);
			CombinableElement result;
			try
			{
				Sketch sketch = this._elementManager.FindElement<Sketch>(extrusion.Definition.SketchId);
				SketchPlane sketchPlane = null;
				try
				{
					sketchPlane = this._sketchCreator.Create(sketch);
				}
				catch (SketchCreatorException inner)
				{
					throw new ExtrusionCreatorException("failed to create sketch", inner, ErrorCode.TRANSLATION_UNEXPECTED_ERROR);
				}
				Plane sketchPlaneGeometry = sketchPlane.GetPlane();
				// Example: origin (0,0,0), normal (0,0,1) and StartOffset 2 give startOrigin
				// (0,0,2); the same offset vector later shifts every profile curve.
				XYZ startOffset = sketchPlaneGeometry.Normal.Multiply(extrusion.Definition.StartOffset);
				XYZ startOrigin = sketchPlaneGeometry.Origin.Add(startOffset);
				Plane plane = this._revitObjectFactory.NewPlane(sketchPlaneGeometry.Normal, startOrigin);
				SketchPlane revitSkecthplane = this._revitObjectFactory.NewSketchPlane(plane);
				ReferencePlane startReferecnePlane = null;
				ReferencePlane endReferencePlane = null;
				// Two pairs of planes are made. Each form is aligned to the pair from
				// CreateStartEndRefPlanes when both of its planes exist, and otherwise to this
				// pair.
				this.CreateStartEndAlignedRefPlanes(extrusion, out startReferecnePlane, out endReferencePlane);
				ReferencePlane startRefPlaneForAlighment = null;
				ReferencePlane endRefPlaneForAlignment = null;
				this.CreateStartEndRefPlanes(extrusion, out startRefPlaneForAlighment, out endRefPlaneForAlignment);
				CombinableElementArray combinableElementArray = this._revitObjectFactory.NewCombineElementArray();
				// Collects the geometry of every model curve across all profiles, and the
				// profile-reference step later receives this whole list for each profile.
				List<Curve> profileCurves = new List<Curve>();
				try
				{
					foreach (Profile profile in extrusion.Definition.Profiles)
					{
						ReferenceArray referenceArray = new ReferenceArray();
						foreach (object curveArray in this._profileCreator.Create(profile))
						{
							foreach (object profileCurve in ((CurveArray)curveArray))
							{
								// Curves from the profile creator are moved by the start offset
								// vector before they become model curves on the shifted sketch
								// plane.
								Curve curve = ((Curve)profileCurve).CreateTransformed(Transform.CreateTranslation(startOffset));
								ModelCurve modelCurve = this._revitObjectFactory.NewModelCurve(curve, revitSkecthplane);
								referenceArray.Append(new Reference(modelCurve));
								profileCurves.Add(modelCurve.GeometryCurve);
							}
						}
						// Builds one form per profile; each form is appended to the array that is
						// combined after the loop.
						Form form = this.CreateExtrusionForm(revitSkecthplane, referenceArray, extrusion);
						// Hiding applies only to non-cut forms whose feature is marked not
						// visible.
						if (Feature.OperationType.CUT != extrusion.Operation && !extrusion.Visible)
						{
							this._revitObjectFactory.SetElementInvisible(form);
						}
						if (null != startRefPlaneForAlighment && null != endRefPlaneForAlignment)
						{
							this.AlignStartEndFacesWithReferencePlanes(form, startRefPlaneForAlighment, endRefPlaneForAlignment);
						}
						else
						{
							this.AlignStartEndFacesWithReferencePlanes(form, startReferecnePlane, endReferencePlane);
						}
						combinableElementArray.Append(form);
					}
				}
				catch (ProfileCreatorException inner2)
				{
					throw new ExtrusionCreatorException("failed to create profile", inner2, ErrorCode.TRANSLATION_UNEXPECTED_ERROR);
				}
				try
				{
					// The chosen view looks along a direction collinear with the shifted sketch
					// plane's normal, in either sense.
					View dimensioningViewByNormalDirection = this._revitViewUtil.GetDimensioningViewByNormalDirection(revitSkecthplane.GetPlane().Normal);
					foreach (Profile profile in extrusion.Definition.Profiles)
					{
						this._profileReferenceCreator.Create(profile, profileCurves, dimensioningViewByNormalDirection);
					}
				}
				catch (ProfileReferenceCreatorException inner3)
				{
					throw new ExtrusionCreatorException("failed to create profile reference", inner3, ErrorCode.TRANSLATION_UNEXPECTED_ERROR);
				}
				try
				{
					// Merges all the per-profile forms into the single element that Create
					// returns.
					result = this._revitObjectFactory.CombineElements(combinableElementArray);
				}
				catch (TransactionFailException ex)
				{
					throw new ExtrusionCreatorException("failed to combine extrusion results", ex, ErrorCode.TRANSLATION_UNEXPECTED_ERROR);
				}
				catch (Autodesk.Revit.Exceptions.ApplicationException ex2)
				{
					throw new ExtrusionCreatorException("failed to combine extrusion results", ex2, ErrorCode.TRANSLATION_UNEXPECTED_ERROR);
				}
			}
			catch (ExtrusionCreatorException ex3)
			{
				// Only ExtrusionCreatorException is logged here, and it is rethrown so the caller
				// still sees the failure.
				this._logWriter.ReportError(extrusion.Id, ex3.ErrorCode, ex3.Message);
				throw;
			}
			finally
			{
				// Runs on success and on any exception, so the failures log is always closed and
				// completion is always reported.
				this._creatorFailuresProcessor.EndLog();
				this._logWriter.ReportObjectFinishedCreating(feature.Id);
			}
			return result;
		}
	}
}
