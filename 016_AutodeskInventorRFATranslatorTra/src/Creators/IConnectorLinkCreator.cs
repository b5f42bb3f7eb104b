/*
 * Takes one BIMConnectorLink and returns nothing, so any effect is a side effect.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface IConnectorLinkCreator
    {
        void Create(BIMConnectorLink bimConnectorLink);
    }
}
