/*
 * Two Create overloads: one for body appearance data, one for feature appearance data.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface IBodyAppearanceCreator
    {
        void Create(BodyAppearanceData bodyAppearanceData);
        void Create(FeatureAppearanceData featureAppearanceData);
    }
}
