/*
 * Takes a Profile, a sequence of Revit curves and a View, and returns nothing.
 */
using Autodesk.Revit.DB;
using System.Collections.Generic;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    using Utils;
    interface IProfileReferenceCreator
    {
        void Create(Profile profile, IEnumerable<Curve> profileCurves, View view);
    }
}
