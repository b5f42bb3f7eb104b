using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Extrusion = Autodesk.Revit.DB.Extrusion;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using ReferencePlane = Autodesk.Revit.DB.ReferencePlane;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class GenericExtrusionCreator : ExtrusionCreator
    {
        private Extrusion CreateExtrusion(SketchPlane sketchPlane, CurveArrArray profile, Autodesk.Inventor.RFATranslator.Translate.Component.Extrusion extrusion)
        {
            double startOffset = extrusion.Definition.StartOffset;
            double endOffset = extrusion.Definition.EndOffset;

            // Every operation other than cut joins, so only a cut creates a void extrusion.
            bool bJoin = (extrusion.Operation == Autodesk.Inventor.RFATranslator.Translate.Component.Feature.OperationType.OT_CUT ? false : true);

            try
            {
                // Both transaction failures and Revit API errors are turned into a single
                // extrusion error code.
                return _revitObjectFactory.NewExtrusion(sketchPlane, profile, startOffset, endOffset, bJoin);
            }
            catch (TransactionFailException error)
            {
                throw new ExtrusionCreatorException("failed to create extrusion via Revit API",
                    error,
                    ErrorDefinitions.ErrorCode.EXTRUSION_CREATION_FAILURE);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException error)
            {
                throw new ExtrusionCreatorException("failed to create extrusion via Revit API",
                    error,
                    ErrorDefinitions.ErrorCode.EXTRUSION_CREATION_FAILURE);
            }
        }

        public GenericExtrusionCreator(ElementManager elementManager,
            IRevitElementManager revitElementManager,
            IRevitObjectFactory revitObjectFactory,
            IRevitParameterUtil revitParameterUtil,
            IRevitViewUtil revitViewUtil,
            ISketchCreator sketchCreator,
            IProfileCreator profileCreator,
            IProfileReferenceCreator profileReferenceCreator,
            IReferencePlaneCreator referencePlaneCreator,
            ICreatorLogWriter logWriter,
            RevitFailuresProcessor creatorFailuresProcessor)
            :
            base(elementManager,
            revitElementManager,
            revitObjectFactory,
            revitParameterUtil,
            revitViewUtil,
            sketchCreator,
            profileCreator,
            profileReferenceCreator,
            referencePlaneCreator,
            logWriter,
            creatorFailuresProcessor)
        {

        }

        // The Generic Extrusion requires sketch and one profile. At this moment
        // the input Feature is expected to be the Extrusion (runtime uses it)
        // and similar methods in the future will always have to be invoked
        // with a proper, intended class.
        public override CombinableElement Create(Feature feature)
        {
            // This cast gives null for any feature that is not an Extrusion, and the next line
            // would then throw NullReferenceException. Callers must pass an Extrusion.
            Autodesk.Inventor.RFATranslator.Translate.Component.Extrusion component = feature as Autodesk.Inventor.RFATranslator.Translate.Component.Extrusion;
            // note: next Utils are used to collect errors/warnings happened
            // during the Feature creation, and then save or not the log report
            RevitFailuresLogger revitFailureLogger = new RevitFailuresLogger(component.Id, _logWriter);
            // Revit failures raised between StartLog and EndLog are recorded against this feature
            // id. The finally block always ends the log, even on error.
            _creatorFailuresProcessor.StartLog(revitFailureLogger);

            try
            {
                Autodesk.Inventor.RFATranslator.Translate.Component.Sketch component_sketch =
                    _elementManager.FindElement<Autodesk.Inventor.RFATranslator.Translate.Component.Sketch>(component.Definition.SketchId);

                SketchPlane revitSketchPlane = null;
                try
                {
                    revitSketchPlane = _sketchCreator.Create(component_sketch);
                }
                catch (SketchCreatorException error)
                {
                    throw new ExtrusionCreatorException("failed to create sketch",
                        error,
                        ErrorDefinitions.ErrorCode.EXTRUSION_CREATION_FAILURE);
                }

                // Create Reference Planes for ExtrusionAlignment support
                ReferencePlane RefPlaneEndsMoved = null;
                ReferencePlane RefPlaneEndsOriginal = null;
                // The aligned planes are always created, but they are used only when the offset
                // planes below are missing.
                CreateStartEndAlignedRefPlanes(component, out RefPlaneEndsMoved, out RefPlaneEndsOriginal);

                // Create Reference Planes for Start/End offset support
                ReferencePlane RefPlaneStartNonUnal = null;
                ReferencePlane RefPlaneEndNonUnal = null;
                CreateStartEndRefPlanes(component, out RefPlaneStartNonUnal, out RefPlaneEndNonUnal);

                CombinableElementArray combi_Array = _revitObjectFactory.NewCombineElementArray();
                List<Curve> curveList = new List<Curve>();

                try
                {
                    // Loop through every profile in order to create one Revit extrusion from each profile.
                    foreach (Autodesk.Inventor.RFATranslator.Translate.Component.Profile profile in component.Definition.Profiles)
                    {
                        // Each profile becomes its own Revit extrusion. All of them share the one
                        // sketch plane and the same offsets.
                        CurveArrArray profileArray = _profileCreator.Create(profile);

                        Extrusion revitExtrusion = CreateExtrusion(revitSketchPlane, profileArray, component);
                        // Profiles that had visibility = false, or profiles that do cut,
                        // or if extrusion as a whole do cut (not visible extrusions),
                        // set to invisible
                        if ((component.Operation != Autodesk.Inventor.RFATranslator.Translate.Component.Feature.OperationType.OT_CUT) && (component.Visible == false))
                        {
                            _revitObjectFactory.SetElementInvisible(revitExtrusion);
                        }

                        // If either offset plane is missing, the extrusion ends are driven through
                        // the lock parameters and then aligned to the moved and original planes.
                        if ((RefPlaneStartNonUnal == null) || (RefPlaneEndNonUnal == null))
                        {
                            // In order to set parameters to created start/end aligned extrusion, special treatment needs to be made. As far as we know, we need to call
                            //  ExtrusionUtils.ExtrusionToFaceAlignment to set it up but problem is that this method does not work on sketchbased extrusions. We, therefore,
                            //  delete the extrusion and create special extrusion on sketch plane of unmoved planes and than return it to its original position. It is preferable
                            //  to do this on the flat area so that problematic faces of extrusion are lying within the extrusion and are not exposed. ReferencePlanes will on the
                            //  next step serve as position reference to move the extrusion back to original position
                            //   - It seems they are Dimension constraints the parameters LockParameter1, LockParameter2 may be associated with (those params are available
                            //     only when extrusion contains a sketch). Associating the params we dont need the reference planes for unmoved faces and root parameters.
                            //   - The option below can not be turned off becos the Extrusion s not considered solid at that momment.
                            try
                            {
                                AssociateExtrusionParameter(component.Definition.GetAssociateStartParameterId(), BuiltInParameter.EXTRUSION_LOCK_PARAM_1, revitExtrusion);
                                AssociateExtrusionParameter(component.Definition.GetAssociateEndParameterId(), BuiltInParameter.EXTRUSION_LOCK_PARAM_2, revitExtrusion);
                            }
                            catch (TransactionFailException error)
                            {
                                // A failed constraint is logged, but alignment and combining still
                                // go ahead, so the geometry is kept even without the parameter
                                // link.
                                _logWriter.ReportError(feature.Id, ErrorDefinitions.ErrorCode.EXTRUSION_ADD_CONSTRAINT_FAILED, error.Message);
                            }
                            catch (Autodesk.Revit.Exceptions.ApplicationException error)
                            {
                                _logWriter.ReportError(feature.Id, ErrorDefinitions.ErrorCode.EXTRUSION_ADD_CONSTRAINT_FAILED, error.Message);
                            }
                            AlignStartEndFacesWithReferencePlanes(revitExtrusion, RefPlaneEndsMoved, RefPlaneEndsOriginal);
                        }
                        else
                        {
                            // In case we had start/end offset then they are set and we do not need
                            // to move the extrusion
                            AlignStartEndFacesWithReferencePlanes(revitExtrusion, RefPlaneStartNonUnal, RefPlaneEndNonUnal);
                        }

                        combi_Array.Append(revitExtrusion);

                        // Get a list of all curves belonging to extrusion - needed in case driving dimensions are needed
                        foreach (CurveArray loop in revitExtrusion.Sketch.Profile)
                        {
                            foreach (Curve curve in loop)
                            {
                                curveList.Add(curve);
                            }
                        }
                    }
                }
                catch (ProfileCreatorException error)
                {
                    throw new ExtrusionCreatorException("failed to create profile",
                        error,
                        ErrorDefinitions.ErrorCode.EXTRUSION_CREATION_FAILURE);
                }

                try
                {
                    // References are created only after every extrusion exists, so each profile
                    // can use curves from any extrusion. The view is chosen to match the sketch
                    // normal.
                    View dimensioningView = _revitViewUtil.GetDimensioningViewByNormalDirection(revitSketchPlane.GetPlane().Normal);
                    foreach (Autodesk.Inventor.RFATranslator.Translate.Component.Profile profile in component.Definition.Profiles)
                    {
                        _profileReferenceCreator.Create(profile, curveList, dimensioningView);
                    }
                }
                catch (ProfileReferenceCreatorException error)
                {
                    throw new ExtrusionCreatorException("failed to create profile reference",
                        error,
                        ErrorDefinitions.ErrorCode.EXTRUSION_CREATION_FAILURE);
                }

                try
                {
                    // All per-profile extrusions are merged into one combined element. This is
                    // what the method returns.
                    return _revitObjectFactory.CombineElements(combi_Array);
                }
                catch (TransactionFailException error)
                {
                    throw new ExtrusionCreatorException("failed to combine extrusion results",
                        error,
                        ErrorDefinitions.ErrorCode.EXTRUSION_CREATION_FAILURE);
                }
                catch (Autodesk.Revit.Exceptions.ApplicationException error)
                {
                    throw new ExtrusionCreatorException("failed to combine extrusion results",
                        error,
                        ErrorDefinitions.ErrorCode.EXTRUSION_CREATION_FAILURE);
                }
            }
            catch (ExtrusionCreatorException error)
            {
                _logWriter.ReportError(component.Id,
                    error.ErrorCode,
                    error.Message);
                
                throw;
            }
            finally
            {
                _creatorFailuresProcessor.EndLog();
                // Completion is reported in every case, including failure, so each feature is
                // always closed in the log.
                _logWriter.ReportObjectFinishedCreating(feature.Id);
            }
        }

    } // generic extrusion class
} // namespace
