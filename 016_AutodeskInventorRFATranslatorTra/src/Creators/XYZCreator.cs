/*
 * Builds Revit XYZ values from Component points and vectors by passing their three components to
 * the Revit object factory. Both overloads share CreateXYZ. Each one wraps a Revit
 * ApplicationException in an XYZCreatorException whose label names the overload that failed.
 */
using System;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class XYZCreator : IXYZCreator
    {
        private IRevitObjectFactory _revitObjectFactory;

        public XYZCreator(IRevitObjectFactory revitObjectFactory, ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
        }

        public XYZ Create(Component.Point point)
        {
            try
            {
                return CreateXYZ(point.X, point.Y, point.Z);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new XYZCreatorException("XYZCreator.Create by Point", ex);
            }
        }
        public XYZ Create(Vector vector)
        {
            try
            {
                return CreateXYZ(vector.X, vector.Y, vector.Z);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new XYZCreatorException("XYZCreator.Create by Vector", ex);
            }
        }

        /// <summary>
        /// Holds the one factory call that both overloads depend on, so each overload's catch
        /// covers it.
        /// </summary>
        private XYZ CreateXYZ(double x, double y, double z)
        {
            return _revitObjectFactory.NewXYZ(x, y, z);
        }
    }
}
