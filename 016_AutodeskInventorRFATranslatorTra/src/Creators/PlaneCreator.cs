/*
 * Converts a component plane into a Revit Plane by turning its normal and root point into Revit
 * XYZ values and passing them to the object factory.
 */
#region Namespaces
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
using Autodesk.Revit.DB;
#endregion

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class PlaneCreator : IPlaneCreator
    {
        public PlaneCreator(IRevitObjectFactory revitObjectFactory, IXYZCreator xyzCreator, 
                            ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _xyzCreator = xyzCreator;
        }
       
        /// <summary>
        /// Point conversion failures and Revit API failures both surface as PlaneCreatorException,
        /// with different messages. The normal is converted before the root point, so a bad normal
        /// is the one reported.
        /// </summary>
        public Plane Create(RFATranslator.Translate.Component.Plane plane)
        {
            try
            {
                XYZ normal = _xyzCreator.Create(plane.Normal);
                XYZ rootPoint = _xyzCreator.Create(plane.RootPoint);

                return _revitObjectFactory.NewPlane(normal, rootPoint);
            }
            catch (XYZCreatorException ex)
            {
                throw new PlaneCreatorException("PlaneCreator.Create XYZCreator failed", ex);
            }
            catch (ApplicationException ex)
            {
                throw new PlaneCreatorException("PlaneCreator.Create Revit API failed", ex);
            }
        }
        
        #region Private members
        private IRevitObjectFactory _revitObjectFactory;
        private IXYZCreator _xyzCreator;
        #endregion Private members
    } // PlaneCreator : IPlaneCreator
}
