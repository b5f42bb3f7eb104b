/*
 * Turns a translator arc, given by its start point, end point and one point on the curve, into a
 * Revit curve. Create checks the geometry type, converts the three points to Revit XYZ values
 * through the XYZ creator, and hands them to the object factory. Failures in point conversion, in
 * a transaction or in the Revit API all surface as ArcCreatorException, with the original
 * exception kept as the inner exception.
 */
using System;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using RevitAPI = Autodesk.Revit.DB;
using Component = Autodesk.Inventor.RFATranslator.Translate.Component;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class ArcCreator : ICurveCreator
    {
        private IRevitObjectFactory _revitObjectFactory;
        private IXYZCreator _xyzCreator;

        public ArcCreator(
            IRevitObjectFactory revitObjectFactory,
            IXYZCreator xyzCreator,
            ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _xyzCreator = xyzCreator;
        }

        /// <summary>
        /// Any Geometry that is not a Component.Arc fails here, before any point is converted.
        /// </summary>
        public RevitAPI.Curve Create(Geometry curveGeometry)
        {
            Component.Arc arc = curveGeometry as Component.Arc;
            if (arc == null) 
            {
                throw new ArcCreatorException("ArcCreator.Create: curveGeometry is not a valid arc.");
            }
            try
            {
                RevitAPI.XYZ startPoint = _xyzCreator.Create(arc.StartPoint);
                RevitAPI.XYZ endPoint = _xyzCreator.Create(arc.EndPoint);
                RevitAPI.XYZ midPoint = _xyzCreator.Create(arc.PointOnCurve);
                // NewArc takes the two endpoints first and the point on the curve last. The third
                // point is an interior point, not a center.
                return _revitObjectFactory.NewArc(startPoint, endPoint, midPoint);
            }
            catch(XYZCreatorException ex)
            {
                throw new ArcCreatorException("ArcCreator.Create failed when creating points", ex);
            }
            catch (TransactionFailException ex)
            {
                throw new ArcCreatorException("ArcCreator.Create Revit API failed to create arc", ex);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new ArcCreatorException("ArcCreator.Create Revit API failed to create arc", ex);
            }
        }
    }
}
