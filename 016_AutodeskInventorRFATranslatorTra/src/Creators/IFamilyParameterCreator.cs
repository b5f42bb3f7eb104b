/*
 * Creates a Revit FamilyParameter from a Component Parameter through the supplied FamilyManager
 * and returns it.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface IFamilyParameterCreator
    {
        FamilyParameter Create(Component.Parameter param, FamilyManager familyMgr);
    }
}
