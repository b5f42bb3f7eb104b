using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    /// <summary>
    /// Revit GenericFace creator class.
    /// Generic Faces are used to determine Faces for ApplyAppearance Custom Action
    /// </summary>
    internal class GenericFaceCreator : IGenericFaceCreator, IFaceCreator
    {
        /// <summary>
        /// Matches source faces to faces of the created Revit solids, for use when applying
        /// appearances.
        /// </summary>
        private IRevitMatchingManager _revitMatchingManager;
        private ICreatorLogWriter _logWriter;

        public GenericFaceCreator(IRevitMatchingManager revitMatchingManager,
            ICreatorLogWriter logWriter)
        {
            _revitMatchingManager = revitMatchingManager;
            _logWriter = logWriter;
        }

        /// <summary>
        /// Implementation of IFaceCreator to create generic face
        /// </summary>
        public Face Create(IFace face)
        {
            CombinableElement revitSolidElement;
            // Used when the caller does not need the matched solid.
            return Create(face, out revitSolidElement);
        }

        /// <summary>
        /// Implementation to create generic face and get out mathed solid element
        /// </summary>
        public Face Create(IFace face, out CombinableElement revitSolidElement)
        {
            GenericFace component = face as GenericFace;
            if (component == null)
            {
                // Only GenericFace inputs are supported. Any other face type is a caller error and
                // is not logged.
                throw new ArgumentException("input face is not a Generic face");
            }

            IEnumerable<Face> matchedFaces = CreateMultiple(face, out revitSolidElement);

            // CreateMultiple throws when nothing matches, so in practice null is returned here
            // only if it returns null without throwing.
            if (matchedFaces == null || (matchedFaces.Count() == 0))
            {
                return null;
            }
            else // Handle the case where planar faces may be split
            {
                // One planar face can be split into several Revit faces. This overload returns
                // only the first, while CreateMultiple returns them all.
                return matchedFaces.First<Face>();
            }
        }

        /// <summary>
        /// Implementation to create generic face and get out mathed solid element
        /// </summary>
        public IEnumerable<Face> CreateMultiple(IFace face, out CombinableElement revitSolidElement)
        {
            GenericFace component = face as GenericFace;
            if (component == null)
            {
                throw new ArgumentException("input face is not a Generic face");
            }

            try
            {
                IEnumerable<Face> matchedFaces = _revitMatchingManager.GetMatchedFaces(component, out revitSolidElement);

                // Finding no match counts as a failure. It is logged against the face id and
                // rethrown, so callers never get an empty result.
                if (matchedFaces == null || (matchedFaces.Count() == 0))
                {
                    throw new GenericFaceCreatorException(
                        "GenericFaceCreator.Create: Model face can not be matched.",
                        ErrorDefinitions.ErrorCode.GENERIC_FACE_CREATION_FAILURE);
                }

                return matchedFaces;
            }
            catch (GenericFaceCreatorException error)
            {
                _logWriter.ReportError(component.Id,
                    error.ErrorCode,
                    error.Message);
                throw;
            }
        }
    } // GenericFaceCreator class
} // namespace
