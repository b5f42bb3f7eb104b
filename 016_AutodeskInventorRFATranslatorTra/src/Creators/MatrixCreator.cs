/*
 * Converts a translator Matrix into a Revit Transform by reading its coordinate system and copying
 * the origin and the three axis vectors, component by component, into a new transform. A null
 * matrix and Revit API failures both surface as MatrixCreatorException, and nothing is logged
 * here.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using System;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class MatrixCreator : IMatrixCreator
    {
        private IRevitObjectFactory _RevitObjectFactory;

        public MatrixCreator(IRevitObjectFactory revitObjectFactory, ICreatorLogWriter logWriter)
        {
            _RevitObjectFactory = revitObjectFactory;
        }

        public Transform Create(Matrix matrix)
        {
            if (null == matrix)
            {
                throw new MatrixCreatorException("MatrixCreator.Create: input is not a valid Matrix");
            }
            try
            {
                Point origin;
                Vector xVector, yVector, zVector;
                // Example: a matrix with origin (5, 0, 0) and unit X, Y and Z axes yields a
                // transform with Origin (5, 0, 0) and BasisX, BasisY and BasisZ equal to those
                // unit vectors.
                matrix.GetCoordinateSystem(out origin, out xVector, out yVector, out zVector);

                Transform xForm =_RevitObjectFactory.NewTransform();
                xForm.BasisX = _RevitObjectFactory.NewXYZ(xVector.X, xVector.Y, xVector.Z);
                xForm.BasisY = _RevitObjectFactory.NewXYZ(yVector.X, yVector.Y, yVector.Z);
                xForm.BasisZ = _RevitObjectFactory.NewXYZ(zVector.X, zVector.Y, zVector.Z);
                xForm.Origin = _RevitObjectFactory.NewXYZ(origin.X, origin.Y, origin.Z);

                return xForm;
            }
            catch (ApplicationException revitApplicationException)
            {
                throw new MatrixCreatorException("MatrixCreator.Create Revit API failed", revitApplicationException);
            }            
        }
    }
}
