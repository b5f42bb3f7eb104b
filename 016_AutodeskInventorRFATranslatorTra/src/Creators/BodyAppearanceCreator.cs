/*
 * Gives a solid body or a feature element in the Revit family a material whose appearance matches
 * a translated asset. Both public entry points look up the target element and the asset and pass
 * them to the shared private method. On an AppearanceCreatorException they report it against the
 * body or feature id before rethrowing. The private method reads the element's material parameter
 * and leaves it alone if the current material already shows the same appearance; otherwise it
 * assigns a newly created or duplicated material. Asset, material, transaction and Revit errors
 * are rewrapped as AppearanceCreatorException with kBodyAppearanceCreatorFailure.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using Autodesk.Revit.Exceptions;
using Parameter = Autodesk.Revit.DB.Parameter;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class BodyAppearanceCreator : IBodyAppearanceCreator
    {
        private ElementManager _elementManager;
        private IRevitElementManager _revitElementManager;
        private IRevitObjectFactory _revitObjectFactory;
        private IRevitParameterUtil _revitParameterUtil;
        private IAssetCreator _assetCreator;
        private IMaterialCreator _materialCreator;
        private ICreatorLogWriter _logWriter;

        public BodyAppearanceCreator(ElementManager elementManager, IRevitElementManager revitElementManager,
            IRevitObjectFactory revitObjectFactory, IRevitParameterUtil revitParameterUtil,
            IAssetCreator assetCreator, IMaterialCreator materialCreator, ICreatorLogWriter logWriter)
        {
            _elementManager = elementManager;
            _revitElementManager = revitElementManager;
            _revitObjectFactory = revitObjectFactory;
            _revitParameterUtil = revitParameterUtil;
            _assetCreator = assetCreator;
            _materialCreator = materialCreator;
            _logWriter = logWriter;
        }

        public void Create(BodyAppearanceData bodyAppearanceData)
        {
            try
            {
                // The body id selects a solid body; the feature overload below uses FindFeature
                // instead.
                var revitCombinableElement = _revitElementManager.FindSolidBody(bodyAppearanceData.BodyId);
                var asset = _elementManager.FindElement<Asset>(bodyAppearanceData.AssetId);

                Create(revitCombinableElement, asset);
            }
            catch (AppearanceCreatorException ex)
            {
                // Errors are logged here with the caller's id, since the private method takes no
                // id and cannot report it.
                _logWriter.ReportError(bodyAppearanceData.BodyId, ex.ErrorCode, ex.Message);
                throw;
            }
        }

        public void Create(FeatureAppearanceData featureAppearanceData)
        {
            try
            {
                var revitCombinableElement = _revitElementManager.FindFeature(featureAppearanceData.FeatureId);
                var asset = _elementManager.FindElement<Asset>(featureAppearanceData.AssetId);
                
                Create(revitCombinableElement, asset);
            }
            catch (AppearanceCreatorException ex)
            {
                _logWriter.ReportError(featureAppearanceData.FeatureId, ex.ErrorCode, ex.Message);
                throw;
            }
        }

        private void Create(CombinableElement revitCombinableElement, Asset asset)
        {
            try
            {
                // Thrown before any Revit change and without an inner exception; the public caller
                // logs it with the body or feature id.
                if (asset == null)
                {
                    throw new AppearanceCreatorException("BodyAppearanceCreator failed", null, ErrorCode.kBodyAppearanceCreatorFailure);
                }
                // The asset is converted first, so its wrapper can be compared with the current
                // appearance and handed to DuplicateMaterial.
                var revitAssetWrapper = _assetCreator.Create(asset);
                Parameter materialParameter = revitCombinableElement.get_Parameter(BuiltInParameter.MATERIAL_ID_PARAM);
                ElementId materialId = materialParameter.AsElementId();
                Material material = _revitObjectFactory.GetElement<Material>(materialId);
                
                // When no Material is found for the element's material id, a fresh material is
                // made from the asset.
                if (material == null) 
                {
                    material = _materialCreator.Create(asset);
                }
                else
                {
                    AppearanceAssetElement appearanceAssetElement =
                        _revitObjectFactory.GetElement<AppearanceAssetElement>(material.AppearanceAssetId);
                    
                    // Equality is checked on the wrappers; a matching rendering asset means the
                    // material already has this appearance, so the parameter is left untouched.
                    if (appearanceAssetElement != null &&
                        new RevitAPIWrapper.AssetWrapper(appearanceAssetElement.GetRenderingAsset()) == revitAssetWrapper)
                    {
                        return;
                    }

                    // A material with neither a structural nor a thermal asset is replaced by a
                    // new one; otherwise the current material is duplicated under the asset's
                    // display name with the new appearance.
                    if (ElementId.InvalidElementId == material.StructuralAssetId &&
                        ElementId.InvalidElementId == material.ThermalAssetId)
                    {
                        material = _materialCreator.Create(asset);
                    }
                    else
                    {
                        material = _revitObjectFactory.DuplicateMaterial(material, asset.DisplayName, 
                            revitAssetWrapper);
                    }
                }

                // Reached only when a new or duplicated material was chosen; the element's
                // material parameter is pointed at it.
                _revitParameterUtil.SetParameterValue(materialParameter, material.Id);
            }
            catch (AssetCreatorException ex)
            {
                throw new AppearanceCreatorException("AssetCreator failed", ex, ErrorCode.kBodyAppearanceCreatorFailure);
            }
            catch (MaterialCreatorException ex)
            {
                throw new AppearanceCreatorException("MaterialCreator failed", ex, ErrorCode.kBodyAppearanceCreatorFailure);
            }
            catch (TransactionFailException ex)
            {
                throw new AppearanceCreatorException("BodyAppearanceCreator failed", ex, ErrorCode.kBodyAppearanceCreatorFailure);
            }
            catch (ApplicationException ex)
            {
                // With no System using here, this is Revit's ApplicationException, covering other
                // Revit API failures.
                throw new AppearanceCreatorException("BodyAppearanceCreator failed", ex, ErrorCode.kBodyAppearanceCreatorFailure);
            }
        }
    }
}
