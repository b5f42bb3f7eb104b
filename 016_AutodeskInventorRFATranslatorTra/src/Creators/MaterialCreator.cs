/*
 * Returns a Revit appearance material for an asset and creates it at most once per asset id. A
 * material already registered in the Revit element manager is returned directly. Otherwise the
 * asset wrapper registered under the same id is used to create a material named after the asset's
 * display name, which is registered so later calls with that id get it back. Failures are raised
 * as MaterialCreatorException, reported against the asset id, and rethrown.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using AssetWrapper = Autodesk.Inventor.RFATranslator.Translate.RevitServer.RevitAPIWrapper.AssetWrapper;
using ElementId = Autodesk.Revit.DB.ElementId;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
using System;
using ErrorDefinition = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class MaterialCreator : IMaterialCreator
    {

        private ElementManager _elementManager;
        private IRevitElementManager _revitElementManager;
        private IRevitObjectFactory _revitObjectFactory;
        private ICreatorLogWriter _logWriter;
        public MaterialCreator(ElementManager elementManager, IRevitElementManager revitElementManager, IRevitObjectFactory revitObjectFactory, ICreatorLogWriter logWriter)
        {
            _elementManager = elementManager;
            _revitElementManager = revitElementManager;
            _revitObjectFactory = revitObjectFactory;
            _logWriter = logWriter;
        }


        /// <summary>
        /// Create a Revit material
        /// </summary>
        /// <param name="asset">an appearance asset object</param>
        /// <returns>Revit material</returns>
        public Material Create(Asset asset)
        {
            var id = asset.Id;
            // A registered material skips creation and logging, so repeated assets with one id
            // share a single material.
            var material = _revitElementManager.FindMaterial(id);
            if (material != null)
            {
                return material;
            }
            try
            {
                var assetWrapper = _revitElementManager.FindAsset(id);
                // Without a wrapper no material can be built; this exception is reported by the
                // outer catch just like the Revit failures.
                if (null == assetWrapper)
                {
                    throw new MaterialCreatorException("Asset object not found!", null);
                }
                try
                {
                    material = _revitObjectFactory.CreateAppearanceMaterial(asset.DisplayName, assetWrapper);
                    // Registering before returning is what lets the lookup at the top of this
                    // method succeed on the next call with this id.
                    _revitElementManager.RegisterMaterial(asset.Id, material);
                    return material;
                }
                catch (TransactionFailException revitTransactionException)
                {
                    throw new MaterialCreatorException("MaterialCreator.Create Revit API failed", revitTransactionException, ErrorDefinition.ErrorCode.MaterialCreatorFailed);
                }
                catch (ApplicationException revitApplicationException)
                {
                    throw new MaterialCreatorException("MaterialCreator.Create Revit API failed", revitApplicationException, ErrorDefinition.ErrorCode.MaterialCreatorFailed);
                }
            }
            catch (MaterialCreatorException materialCreatorException)
            {
                _logWriter.ReportError(id, materialCreatorException.ErrorCode, materialCreatorException.Message);
                throw;
            }


        }
    }
}
