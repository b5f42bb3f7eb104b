/*
 * Turns one BIMConnector into a Revit ConnectorElement and returns it.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface IConnectorCreator
    {
        ConnectorElement Create(BIMConnector bimConnector);
    }
}
