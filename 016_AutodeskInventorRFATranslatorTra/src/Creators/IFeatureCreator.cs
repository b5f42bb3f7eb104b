/*
 * Turns a Component Feature into a Revit CombinableElement; SweepCreator is an abstract
 * implementation of it.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface IFeatureCreator
    {
        CombinableElement Create(Feature feature);
    }
}
