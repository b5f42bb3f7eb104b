/*
 * Takes one FaceAppearanceData and returns nothing.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface IFaceAppearanceCreator
    {
        void Create(FaceAppearanceData faceAppearanceData);
    }
}
