/*
 * Builds a Revit CurveArray from a profile path. Each profile entity's geometry becomes a Revit
 * curve through a creator picked by geometry type, and the curves are appended in path order.
 */
#region Namespaces
using System.Collections.Generic;
using Autodesk.Revit.DB;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
#endregion

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class ProfilePathCreator : IProfilePathCreator
    {
        public ProfilePathCreator(IRevitObjectFactory revitObjectFactory, ICurveCreatorFactory creatorFactory, 
                                  ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _creatorFactory = creatorFactory;
        }

        /// <summary>
        /// An empty profile path yields an empty array. Curve conversion errors and Revit API
        /// errors are both rethrown as ProfilePathCreatorException, so no partial array is ever
        /// returned.
        /// </summary>
        public CurveArray Create(IEnumerable<ProfileEntity> profilePath)
        {
            try
            {
                CurveArray curveArray = _revitObjectFactory.NewCurveArray();
                foreach (ProfileEntity profileEntity in profilePath)
                {
                    // Example: a profile with a line followed by an arc becomes a two-curve array
                    // with the line first.
                    Autodesk.Revit.DB.Curve revitCurve = _creatorFactory.GetCurveCreator(profileEntity.Geometry.Type).Create( profileEntity.Geometry );
                    curveArray.Append(revitCurve);
                }
                return curveArray;
            }
            catch (CurveCreatorException ex)
            {
                throw new ProfilePathCreatorException("ProfilePathCreator.Create failed to create curves", ex);
            }
            catch (ApplicationException ex)
            {
                throw new ProfilePathCreatorException("ProfilePathCreator.Create Revit API failed", ex);
            }
        }
        
        #region Private members
        private IRevitObjectFactory _revitObjectFactory;
        private ICurveCreatorFactory _creatorFactory;
        #endregion
    } // ProfilePathCreator
}
