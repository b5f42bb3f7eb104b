/*
 * Turns a Component Asset into an AssetWrapper; the alias ties that name to the RevitAPIWrapper
 * type.
 */
using AssetWrapper = Autodesk.Inventor.RFATranslator.Translate.RevitServer.RevitAPIWrapper.AssetWrapper;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface IAssetCreator
    {
        AssetWrapper Create(Asset asset);
    }
}
