namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    // The face creators that FamilyCreatorFactory hands out as IFaceCreator.
    interface ICylindricalFaceCreator : IFaceCreator { }
    interface IConicalFaceCreator : IFaceCreator { }
    interface IRevolvedFaceCreator : IFaceCreator { }
    interface IGenericFaceCreator : IFaceCreator { }
}
