/*
 * Takes one Component Asset and returns nothing.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface IFamilyAppearanceCreator
    {
        void Create(Component.Asset asset);
    }
}
