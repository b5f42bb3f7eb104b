using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;
using System.Linq;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    /// <summary>
    /// Cylindrical face creator class.
    /// </summary>
    internal class CylindricalFaceCreator : ICylindricalFaceCreator, IFaceCreator
    {
        /// <summary>
        /// Revit matching manager, to match imported faces to exisitng faces.
        /// </summary>
        private IRevitMatchingManager _revitMatchingManager;

        /// <summary>
        /// Log writer for exception handling.
        /// </summary>
        private ICreatorLogWriter _logWriter;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="revitMatchingManager">Revit matching manager, to match imported faces to exisitng faces.</param>
        /// <param name="logWriter">CreatorLogWriter object.</param>
        public CylindricalFaceCreator(IRevitMatchingManager revitMatchingManager, ICreatorLogWriter logWriter)
        {
            _revitMatchingManager = revitMatchingManager;
            _logWriter = logWriter;
        }

        /// <summary>
        /// Creates Revit face from the imported one.
        /// </summary>
        /// <param name="face">Imported face.</param>
        /// <returns>The corresponding Revit face.</returns>
        public global::Autodesk.Revit.DB.Face Create(IFace face)
        {
            // The owning solid element is discarded; callers that need it use the overload with
            // the out parameter.
            CombinableElement trash;
            return Create(face, out trash);
        }

        /// <summary>
        /// Creates Revit face from the imported one.
        /// </summary>
        /// <param name="face">Imported face.</param>
        /// <param name="revitSolidElement">Solid element that owns the found face.</param>
        /// <returns>The corresponding Revit face.</returns>
        /// <exception cref="ArgumentException">Thrown when the face is not a cylindrical face.</exception>
        public global::Autodesk.Revit.DB.Face Create(IFace face, out global::Autodesk.Revit.DB.CombinableElement revitSolidElement)
        {
            // The same type check is repeated in CreateMultiple, so a non-cylindrical face is
            // rejected here before any matching work.
            Component.CylindricalFace cylindricalFace = face as Component.CylindricalFace;
            if (cylindricalFace == null)
            {
                throw new ArgumentException("input face is not a cylindrical face");
            }

            IEnumerable<global::Autodesk.Revit.DB.Face> matchedFaces = CreateMultiple(cylindricalFace, out revitSolidElement);

            // This branch is not reached after a failed match, because CreateMultiple throws
            // rather than returning an empty result; null is returned only if that changes.
            if (matchedFaces == null || matchedFaces.Count() == 0)
            {
                return null;
            }

            // When several model faces match, only the first in the matching manager's order is
            // returned.
            return matchedFaces.First();
        }

        /// <summary>
        /// Creates Revit faces matching the imported face.
        /// </summary>
        /// <param name="face">Imported face.</param>
        /// <param name="revitSolidElement">The solid element that owns the matching face.</param>
        /// <returns>The matching Revit faces.</returns>
        /// <exception cref="CylindricalFaceCreatorException">Thrown when this cylindrical face fails to be matched by the host model.</exception>
        public IEnumerable<global::Autodesk.Revit.DB.Face> CreateMultiple(IFace face, out CombinableElement revitSolidElement)
        {
            Component.CylindricalFace cylindricalFace = face as Component.CylindricalFace;
            if (cylindricalFace == null)
            {
                throw new ArgumentException("input face is not a cylindrical face");
            }

            try
            {
                // The solid element is set by the matching manager even when the match fails and
                // an exception follows.
                IEnumerable<global::Autodesk.Revit.DB.Face> matchedFaces = _revitMatchingManager.GetMatchedFaces(cylindricalFace, out revitSolidElement);

                // Count() may enumerate a lazy sequence, and it is enumerated again by any later
                // caller.
                if (matchedFaces == null || matchedFaces.Count() == 0)
                {
                    throw new CylindricalFaceCreatorException("CylindricalFaceCreator.Create: Model face can not be matched.", ErrorDefinitions.ErrorCode.FailToCreateCylindricalFace);
                }

                return matchedFaces;
            }
            catch (CylindricalFaceCreatorException ex)
            {
                // The failure is logged against the imported face's Id and then rethrown, so a
                // caller should not log it again.
                _logWriter.ReportError(cylindricalFace.Id, ex.ErrorCode, ex.Message);
                throw;
            }
        }
    }
}
