/*
 * Turns a sequence of PathEntity items into one Revit ReferenceArray.
 */
using Autodesk.Revit.DB;
using System.Collections.Generic;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    using Utils;
    interface IPathCreator
    {
        ReferenceArray Create(IEnumerable<PathEntity> path);
    }
}
