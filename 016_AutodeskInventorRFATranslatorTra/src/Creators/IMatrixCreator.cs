/*
 * Converts a Component Matrix into a Revit Transform.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface IMatrixCreator
    {
        Transform Create(Matrix matrix);
    }
}
