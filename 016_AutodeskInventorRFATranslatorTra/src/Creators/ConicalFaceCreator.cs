/*
 * Resolves a translated conical face to the matching faces on a Revit solid through the matching
 * manager, and returns the solid that owns them through an out parameter. CreateMultiple treats no
 * match as an error: it logs the error against the face id and rethrows. Create narrows the result
 * to the first match. Input that is not a ConicalFace raises ArgumentException before any lookup
 * or logging.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using ConicalFace = Autodesk.Inventor.RFATranslator.Translate.Component.ConicalFace;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class ConicalFaceCreator : IConicalFaceCreator, IFaceCreator
    {
        private IRevitMatchingManager _revitMatchingManager;
        private ICreatorLogWriter _logWriter;

        public ConicalFaceCreator(IRevitMatchingManager revitMatchingManager, ICreatorLogWriter logWriter)
        {
            _revitMatchingManager = revitMatchingManager;
            _logWriter = logWriter;
        }

        public Face Create(IFace face)
        {
            // The owning solid is discarded for callers of the IFace-only overload.
            CombinableElement revitSolidElement;

            return Create(face, out revitSolidElement);
        }

        public Face Create(IFace face, out CombinableElement revitSolidElement)
        {
            ConicalFace conicalFace = face as ConicalFace;

            if (conicalFace == null)
            {
                throw new ArgumentException("input face is not a conical face");
            }

            IEnumerable<Face> matchedFaces = CreateMultiple(conicalFace, out revitSolidElement);

            if (matchedFaces == null || matchedFaces.Count() == 0)
                return null;

            // When several faces match, only the first in the manager's order is returned.
            return matchedFaces.First();
        }

        public IEnumerable<Face> CreateMultiple(IFace face, out CombinableElement revitSolidElement)
        {
            ConicalFace conicalFace = face as ConicalFace;

            if (conicalFace == null)
            {
                throw new ArgumentException("input face is not a conical face");
            }

            try
            {
                IEnumerable<Face> matchedFaces = _revitMatchingManager.GetMatchedFaces(conicalFace, out revitSolidElement);
                // A null or empty result becomes a ConicalFaceCreatorException, so it is logged
                // like any other failure.
                if (matchedFaces == null || matchedFaces.Count() == 0)
                {
                    throw new ConicalFaceCreatorException("ConicalFaceCreator.Create: Model face can not be matched.",
                        ErrorCode.kConicalFaceCreatorFailure);
                }

                return matchedFaces;
            }
            catch (ConicalFaceCreatorException ex)
            {
                // Logged here once and rethrown unchanged for the caller to handle.
                _logWriter.ReportError(conicalFace.Id, ex.ErrorCode, ex.Message);
                throw;
            }
        }
    }
}
