/*
 * Builds a Revit ReferenceArray for a sweep path. The path entity creator turns each path entity
 * into a Revit reference, and the references are appended in path order.
 */
#region Namespaces
using System.Collections.Generic;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
using Autodesk.Revit.DB;
#endregion

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class PathCreator : IPathCreator
    {
        public PathCreator(IRevitObjectFactory revitObjectFactory, IPathEntityCreator pathEntityCreator)
        {
            _revitObjectFactory = revitObjectFactory;
            _pathEnityCreator = pathEntityCreator;
        }

        /// <summary>
        /// An empty path yields an empty array. Entity creator errors are rewrapped with their own
        /// error code kept, and Revit API failures get SweepPathCreationFailure. Other exceptions
        /// propagate unchanged.
        /// </summary>
        public ReferenceArray Create(IEnumerable<PathEntity> path)
        {
            try
            {
                ReferenceArray refArray = _revitObjectFactory.NewReferenceArray();
                foreach (PathEntity curPathEntity in path)
                {
                    Reference reference = _pathEnityCreator.Create(curPathEntity);
                    // Appending in enumeration order keeps the reference order the same as the
                    // path order.
                    refArray.Append(reference);
                }

                return refArray;
            }
            catch (PathEntityCreatorException ex)
            {
                throw new PathEntityCreatorException("failed to create path entity", ex, ex.ErrorCode);
            }
            catch (ApplicationException ex)
            {
                throw new PathEntityCreatorException("Revit API failed to create ReferenceArray", ex, Component.ErrorDefinitions.ErrorCode.SweepPathCreationFailure);
            }
        }
        
        #region Private members
        private IRevitObjectFactory _revitObjectFactory;
        private IPathEntityCreator _pathEnityCreator;
        #endregion
    } // PathCreator
}
