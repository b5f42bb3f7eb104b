/*
 * Maps a single PathEntity to a Revit Reference.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;
    using Revit.DB;
    interface IPathEntityCreator
    {
        Reference Create(PathEntity pathEntity);
    }
}
