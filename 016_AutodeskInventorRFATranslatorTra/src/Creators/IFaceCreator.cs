/*
 * Offers three ways to turn an IFace into Revit faces: one face, one face plus a CombinableElement
 * through out, or a sequence of faces plus that element.
 */
using System.Collections.Generic;
using Autodesk.Revit.DB;
using Autodesk.Inventor.RFATranslator.Translate.Component;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    interface IFaceCreator
    {
        Face Create(IFace face);
        Face Create(IFace face, out CombinableElement revitSolidElement);
        IEnumerable<Face> CreateMultiple(IFace face, out CombinableElement revitSolidElement);
    }
}
