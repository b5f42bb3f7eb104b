/*
 * Builds and returns a Revit Document from the given RevitExportSettings.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface IDocumentCreator
    {
        Document Create(RevitExportSettings exportSettings);
    }
}
