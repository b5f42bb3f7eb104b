/*
 * Converts a translator circle, given by center, normal and radius, into a Revit circle curve. The
 * center and normal go through the XYZ creator, a plane is built from them by the object factory,
 * and the circle is created on that plane. Failures in point conversion, plane creation or the
 * Revit API are wrapped in CircleCreatorException, with the cause kept as the inner exception.
 */
using System;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using RevitAPI = Autodesk.Revit.DB;
using Component = Autodesk.Inventor.RFATranslator.Translate.Component;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class CircleCreator : ICurveCreator
    {
        private IRevitObjectFactory _revitObjectFactory;
        private IXYZCreator _xyzCreator;

        public CircleCreator(
            IRevitObjectFactory revitObjectFactory,
            IXYZCreator xyzCreator,
            ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _xyzCreator = xyzCreator;
        }

        /// <summary>
        /// Input that is not a Circle throws before any conversion, so the factory is never reached
        /// with the wrong geometry type.
        /// </summary>
        public RevitAPI.Curve Create(Geometry curveGeometry)
        {
            Circle circle = curveGeometry as Circle;
            if (circle == null)
            {
                throw new CircleCreatorException("CircleCreator.Create: curveGeometry is not a valid circle.");
            }
            try
            {
                // The radius is passed on exactly as read, while the center and normal go through
                // the XYZ creator.
                double radius = circle.Radius;
                RevitAPI.XYZ center = _xyzCreator.Create(circle.Center);
                RevitAPI.XYZ normal = _xyzCreator.Create(circle.Normal);
                // The plane takes the normal as its first argument and the center as its origin,
                // so the circle is centered there and lies perpendicular to the normal.
                RevitAPI.Plane newPlane = _revitObjectFactory.NewPlane(normal, center);
                return _revitObjectFactory.NewCircle(newPlane, radius);
            }
            catch (XYZCreatorException ex)
            {
                throw new CircleCreatorException("CircleCreator.Create failed creating XYZ", ex);
            }
            catch (PlaneCreatorException ex)
            {
                throw new CircleCreatorException("CircleCreator.Create failed creating plane", ex);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new CircleCreatorException("CircleCreator.Create Revit API failed.", ex);
            }
        }
    }
}
