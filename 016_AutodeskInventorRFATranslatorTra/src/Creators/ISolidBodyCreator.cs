/*
 * Takes a solid body id and a Revit CombinableElement, and returns a CombinableElement.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface ISolidBodyCreator
    {
        CombinableElement Create(uint solidBodyId, CombinableElement revitFeature);
    }
}
