/*
 * Exports a Revit document with the given settings and reports the outcome through the out
 * RevitRunningStatus, which every implementation must assign before it returns normally.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface IDocumentExporter
    {
        void Export(Document revitDocument, RevitExportSettings exportSettings, out RevitSharedData.RevitRunningStatus runningStatus);
    }
}
