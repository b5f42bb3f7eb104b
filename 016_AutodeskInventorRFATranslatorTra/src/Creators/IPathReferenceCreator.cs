/*
 * Takes a PathEntity sequence together with a sequence of Revit curves and returns nothing.
 */
using System.Collections.Generic;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    using Revit.DB;
    interface IPathReferenceCreator
    {
        void Create(IEnumerable<PathEntity> path, IEnumerable<Curve> revitPathCurves);
    }
}
