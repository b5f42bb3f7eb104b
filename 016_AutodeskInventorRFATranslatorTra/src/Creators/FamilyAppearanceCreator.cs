/*
 * Sets the family's appearance from a translator asset. The asset goes through the asset creator,
 * which reuses or creates the Revit asset wrapper. If that wrapper equals the family's current
 * appearance nothing is written; otherwise the appearance is set under the asset's display name.
 * Transaction, Revit and asset-creation failures all become AppearanceCreatorException: the first
 * two carry a transaction-failure error code, and the asset case carries only the inner exception.
 */
using System;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class FamilyAppearanceCreator : IFamilyAppearanceCreator
    {
        private IRevitObjectFactory _revitObjectFactory;
        private IAssetCreator _assetCreator;
        private ICreatorLogWriter _logWriter;

        public FamilyAppearanceCreator(
            IRevitObjectFactory revitObjectFactory, 
            IAssetCreator assetCreator,
            ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _assetCreator = assetCreator;
            _logWriter = logWriter;
        }

        public void Create(Asset asset)
        {
            try
            {
                // A repeated asset id gives the cached wrapper, which makes the equality check
                // below likely to hold on a second call with the same asset.
                RevitAPIWrapper.AssetWrapper revitAPIAsset = _assetCreator.Create(asset);
                RevitAPIWrapper.AssetWrapper originalFamilyAppearance = _revitObjectFactory.GetFamilyAppearance();
                // When the == check reports the wrappers equal, SetFamilyAppearance is not called
                // at all.
                if (revitAPIAsset == originalFamilyAppearance)
                    return;
                _revitObjectFactory.SetFamilyAppearance(asset.DisplayName, revitAPIAsset);
            }
            catch (TransactionFailException ex)
            {
                throw new AppearanceCreatorException(
                    "FamilyAppearanceCreator failed.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.SetFamilyAppearanceTransactionFailureError);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new AppearanceCreatorException(
                    "FamilyAppearanceCreator failed.",
                    ex,
                    ErrorDefinitions.ErrorCode.SetFamilyAppearanceTransactionFailureError);
            }
            catch (AssetCreatorException ex)
            {
                throw new AppearanceCreatorException(
                    "AssetCreator failed.",
                    ex);
            }
        }
    }
}
