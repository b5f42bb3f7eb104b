/*
 * Turns a translator asset into a Revit asset wrapper, reusing the wrapper already registered
 * under the same asset id. On a cache miss it builds the asset from the binary stream and
 * reference label through the object factory. It then registers the result with the element
 * manager, so later calls with that id return the same wrapper. Failures, including a null result,
 * are reported to the log writer with the asset id and error code, then rethrown.
 */
using System;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using RevitAPI = Autodesk.Revit.DB;
using RevitAPIExceptions = Autodesk.Revit.Exceptions;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class AssetCreator : IAssetCreator
    {
        IRevitElementManager _revitElementManager;
        IRevitObjectFactory _revitObjectFactory;
        ICreatorLogWriter _logWriter;

        public AssetCreator(
            IRevitElementManager revitElementManager,
            IRevitObjectFactory revitObjectFactory,
            ICreatorLogWriter logWriter)
        {
            _revitElementManager = revitElementManager;
            _revitObjectFactory = revitObjectFactory;
            _logWriter = logWriter;
        }

        public RevitAPIWrapper.AssetWrapper Create(Asset asset)
        {
            uint assetId = asset.Id;
            // The lookup comes first, so each asset id produces at most one Revit asset through
            // this creator.
            RevitAPIWrapper.AssetWrapper revitApiAsset = _revitElementManager.FindAsset(assetId);
            if (null != revitApiAsset)
            {
                return revitApiAsset;
            }
            try
            {
                try
                {
                    revitApiAsset = _revitObjectFactory.CreateAsset(
                        asset.BinaryStream, asset.ReferenceLabel);

                    // A null result from the factory counts as a failure and carries the same
                    // error code as a Revit exception.
                    if (revitApiAsset == null)
                        throw new AssetCreatorException(
                            "AssetCreator.Create Revit API failed", ErrorDefinitions.ErrorCode.EmptyAssetError);

                    // Registration happens only after a non-null result, so a failed attempt
                    // leaves no entry and a later call tries again.
                    _revitElementManager.RegisterAsset(assetId, revitApiAsset);
                    return revitApiAsset;
                }
                catch (Autodesk.Revit.Exceptions.ApplicationException ex)
                {
                    throw new AssetCreatorException(
                        "AssetCreator.Create Revit API failed", 
                        ex, 
                        ErrorDefinitions.ErrorCode.EmptyAssetError);
                }
            }
            catch(AssetCreatorException ex)
            {
                _logWriter.ReportError(assetId, ex.ErrorCode, ex.Message);
                throw;
            }
        }
    }
}
