/*
 * Takes a DWG file path, the target Revit document, a transform and a flag, and returns nothing.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface IDerivedSubstituteGeometriesCreator
    {
        void Create(string dwgFilePath, Document revitDocument, Transform transform, bool IsRFA);
    }
}
