/*
 * Has the same Create signature as IConnectorCreator: a BIMConnector goes in and a Revit
 * ConnectorElement comes out.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;

    interface IConnectorLocationCreator
    {
        ConnectorElement Create(BIMConnector bimConnector);
    }
}
