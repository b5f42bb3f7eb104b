/*
 * Returns an ICurveCreator chosen by the Geometry.GeometryType value passed in.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;

    interface ICurveCreatorFactory
    {
        ICurveCreator GetCurveCreator(Geometry.GeometryType curveType);
    }
}
