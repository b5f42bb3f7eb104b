/*
 * Turns a component Line into a bound Revit line: both end points go through the XYZ creator, then
 * the object factory builds the line. Failures in either step are rethrown as LineCreatorException
 * with the original as the inner exception.
 */
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component;

    internal class LineCreator : ICurveCreator
    {
        private IRevitObjectFactory _RevitObjectFactory = null;
        private IXYZCreator _xyzCreator = null;
        
        #region Public Methods

        public LineCreator(IRevitObjectFactory revitObjectFactory, IXYZCreator xyzCreator, ICreatorLogWriter logWriter)
        {
            _RevitObjectFactory = revitObjectFactory;
            _xyzCreator = xyzCreator;
        }

        public Curve Create(Geometry curveGeometry)
        {
            // Geometry of any other type, or null, throws here because this creator handles only
            // Line.
            var line = curveGeometry as Line;
            if (line == null)
            {
                throw new LineCreatorException("LineCreator.Create: curveGeometry is not a valid Line");
            }

            try
            {
                // Start and end points are converted separately, and the result keeps that
                // direction.
                XYZ startPoint = _xyzCreator.Create(line.StartPoint);
                XYZ endPoint = _xyzCreator.Create(line.EndPoint);
                Autodesk.Revit.DB.Line revitLine = _RevitObjectFactory.NewLineBound(startPoint, endPoint);
                return revitLine;
            }
            catch (XYZCreatorException e)
            {
                throw new LineCreatorException("LineCreator.Create failed creating end points", e);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException e)
            {
                // Revit API errors from building the line are wrapped the same way, so callers
                // only need to catch LineCreatorException.
                throw new LineCreatorException("LineCreator.Create Revit API failed", e);
            }
        }

        #endregion
    }
}
