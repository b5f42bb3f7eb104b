/*
 * Picks an IFaceCreator for a given IFace, so the choice can depend on the face itself.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface IFaceCreatorFactory
    {
        IFaceCreator GetFaceCreator(IFace face);
    }
}
