/*
 * Builds a Revit Material from an Asset; the alias makes Asset mean the Component type.
 */
using Autodesk.Revit.DB;
using Asset = Autodesk.Inventor.RFATranslator.Translate.Component.Asset;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface IMaterialCreator
    {
        Material Create(Asset asset);
    }
}
