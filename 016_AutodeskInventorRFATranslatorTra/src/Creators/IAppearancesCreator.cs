/*
 * Takes one AppearancesData and returns nothing, so any effect is a side effect.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface IAppearancesCreator
    {
        void Create(AppearancesData appearancesData);
    }
}
