/*
 * Takes one Revit Document and returns a Document derived from it.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface IDocumentExportAdapter
    {
        Document Create(Document sourceDocument);
    }
}
