/*
 * Turns a Profile into a Revit SweepProfile; SweepProfileCreator implements it.
 */
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    interface ISweepProfileCreator
    {
        Autodesk.Revit.DB.SweepProfile Create(Profile profile);
    }
}
