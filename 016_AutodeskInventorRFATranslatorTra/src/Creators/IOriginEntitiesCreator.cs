/*
 * Takes a sequence of Revit Elements, not Component data, and returns nothing.
 */
using Autodesk.Revit.DB;
using System.Collections.Generic;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;

    interface IOriginEntitiesCreator
    {
        void Create(IEnumerable<Element> originEntities);
    }
}
