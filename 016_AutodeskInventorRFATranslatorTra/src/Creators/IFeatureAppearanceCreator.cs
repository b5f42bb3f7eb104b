/*
 * Takes one FeatureAppearanceData and returns nothing.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Utils;
    using Component;
    interface IFeatureAppearanceCreator
    {
        void Create(FeatureAppearanceData faceAppearanceData);
    }
}
