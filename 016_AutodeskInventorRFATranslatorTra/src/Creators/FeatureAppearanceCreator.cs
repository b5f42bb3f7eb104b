/*
 * Applies an appearance asset to the geometry produced by one translated feature, either to its
 * whole body or face by face. Create checks that Revit has an element for the feature, then asks
 * the ElementManager for the feature's solid bodies. If the feature made exactly one body and no
 * other feature touched it, the body appearance creator handles it; otherwise each listed feature
 * face goes to the face appearance creator. Errors from asset, material and Revit calls are
 * wrapped as AppearanceCreatorException, logged under the feature id and rethrown.
 */
using System;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class FeatureAppearanceCreator : IFeatureAppearanceCreator
    {
        /// <summary>
        /// _elementManager is queried for the translator's own features and solid bodies, while
        /// _revitElementManager looks up the Revit element created for a feature id.
        /// </summary>
        private ElementManager _elementManager = null;
        private IRevitElementManager _revitElementManager = null;
        private IRevitObjectFactory _revitObjectFactory = null;
        private IRevitParameterUtil _revitParameterUtil = null;
        private IAssetCreator _assetCreator = null;
        private IMaterialCreator _materialCreator = null;
        private IBodyAppearanceCreator _bodyAppearanceCreator = null;
        private IFaceAppearanceCreator _faceAppearanceCreator = null;
        private ICreatorLogWriter _logWriter = null;

        public FeatureAppearanceCreator(
            ElementManager elementManager,
            IRevitElementManager revitElementManager,
            IRevitObjectFactory revitObjectFactory,
            IRevitParameterUtil revitParameterUtil,
            IAssetCreator assetCreator,
            IMaterialCreator materialCreator,
            IBodyAppearanceCreator bodyAppearanceCreator,
            IFaceAppearanceCreator faceAppearanceCreator,
            ICreatorLogWriter logWriter)
        {
            _elementManager = elementManager;
            _revitElementManager = revitElementManager;
            _revitObjectFactory = revitObjectFactory;
            _revitParameterUtil = revitParameterUtil;
            _assetCreator = assetCreator;
            _materialCreator = materialCreator;
            _bodyAppearanceCreator = bodyAppearanceCreator;
            _faceAppearanceCreator = faceAppearanceCreator;
            _logWriter = logWriter;
        }

        // We only set appearance overrides
        public void Create(FeatureAppearanceData featureAppearanceData)
        {
            try
            {
                // The inner try turns failures from lower layers into AppearanceCreatorException.
                // The outer try logs each such exception once under the feature id and rethrows it
                // to the caller.
                try
                {
                    // The Revit element is only checked for existence here. A feature that has no
                    // Revit element stops with an error instead of having the appearance applied
                    // to nothing.
                    CombinableElement revitFeature = _revitElementManager.FindFeature(featureAppearanceData.FeatureId);
                    if (revitFeature == null)
                    {
                        throw new AppearanceCreatorException(
                            "Feature not found",
                            null);
                    }

                    // As far as Revit is concerned Solid is a single Body
                    // (however, Body may be made of multiple Shells connected together)

                    Feature component = _elementManager.FindElement<Feature>(featureAppearanceData.FeatureId);

                    SolidBody singleSolid = null;
                    // Example: a feature with SolidBodyIds {7}, whose body 7 lists one feature in
                    // AffectedFeaturesId, takes the whole-body path. If body 7 lists two features,
                    // or the feature made two bodies, singleSolid stays null and the face path is
                    // used instead.
                    if (component.SolidBodyIds.Count == 1)
                    {
                        // Get hold of solid
                        singleSolid = _elementManager.FindElement<SolidBody>(component.SolidBodyIds.First<uint>());
                        // If solid has multiple features (i.e. was modified) then
                        // we should not apply appearance overrides
                        if (singleSolid.AffectedFeaturesId.Count > 1)
                        {
                            singleSolid = null;
                        }
                    }

                    if (singleSolid != null) // This can only happen when Component has 1 BodyID
                    {
                        BodyAppearanceData bodyAppearance = new BodyAppearanceData()
                        {
                            AssetId = featureAppearanceData.AssetId,
                            BodyId = singleSolid.Id
                        };
                        _bodyAppearanceCreator.Create(bodyAppearance);
                    }
                    else // General case, possibly multiple bodies and some get modified
                    {
                        // Process only Faces that are part of this Feature
                        if (featureAppearanceData.FeatureFaceIds == null)
                        {
                            // The face path needs the feature's own face ids to limit the asset to
                            // this feature's faces, so a null list is reported as
                            // APPEARANCE_CREATION_FAILURE.
                            throw new AppearanceCreatorException(
                                "null reference of FeatureAppearanceData.FeatureFaceIds",
                                null,
                                ErrorDefinitions.ErrorCode.APPEARANCE_CREATION_FAILURE);
                        }

                        foreach (uint id in featureAppearanceData.FeatureFaceIds)
                        {
                            // A face that fails with AppearanceCreatorException is logged under
                            // its face id and skipped, so the remaining faces still get the asset.
                            // Any other exception type leaves the loop and reaches the catches
                            // below, which ends processing of the whole feature.
                            try
                            {
                                FaceAppearanceData faceAppearance = new FaceAppearanceData()
                                {
                                    AssetId = featureAppearanceData.AssetId,
                                    FaceId = id
                                };
                                _faceAppearanceCreator.Create(faceAppearance);
                            }
                            catch (AppearanceCreatorException error)
                            {
                                _logWriter.ReportError(id, error.ErrorCode, error.Message);
                            }
                        }
                    }//else
                }
                catch (AssetCreatorException error)
                {
                    // Wrapping keeps the original exception as the inner exception and gives all
                    // three failure sources the same error code, so the caller only has to handle
                    // one exception type.
                    throw new AppearanceCreatorException("AssetCreator failed",
                        error,
                        ErrorDefinitions.ErrorCode.APPEARANCE_CREATION_FAILURE);
                }
                catch (MaterialCreatorException error)
                {
                    throw new AppearanceCreatorException("MaterialCreator failed",
                        error,
                        ErrorDefinitions.ErrorCode.APPEARANCE_CREATION_FAILURE);
                }
                catch (Autodesk.Revit.Exceptions.ApplicationException error)
                {
                    throw new AppearanceCreatorException("FeatureAppearanceCreator failed",
                        error,
                        ErrorDefinitions.ErrorCode.APPEARANCE_CREATION_FAILURE);
                }
            }
            catch (AppearanceCreatorException error)
            {
                _logWriter.ReportError(featureAppearanceData.FeatureId, error.ErrorCode, error.Message);
                throw;
            }
        }
    }
}
