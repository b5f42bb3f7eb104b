/*
 * Supplies Revit faces for a revolved face by asking the matching manager for existing model faces
 * that match it; no geometry is built here. CreateMultiple does the matching and reports an empty
 * result as an error. Both Create overloads go through it and keep only the first match, and the
 * single-argument form drops the solid element that owns the faces.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;
using System.Linq;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
using ErrorDefinition = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using RevolvedFace = Autodesk.Inventor.RFATranslator.Translate.Component.RevolvedFace;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class RevolvedFaceCreator : IRevolvedFaceCreator
    {
        private IRevitMatchingManager _revitMatchingManager;
        private ICreatorLogWriter _logWriter;

        public RevolvedFaceCreator(IRevitMatchingManager revitMatchingManager, ICreatorLogWriter logWriter)
        {
            _revitMatchingManager = revitMatchingManager;
            _logWriter = logWriter;
        }


        /// <summary>
        /// Creates a Revit Revolved Face
        /// </summary>
        /// <param name="face">a face</param>
        /// <returns>Revit revolved face</returns>
        public Face Create(IFace face)
        {

            // The owning solid element is received only to satisfy the out parameter and is then
            // dropped.
            CombinableElement revitSolidElement;
            return Create(face, out revitSolidElement);
        }


        /// <summary>
        /// Creates a Revit Revolved Face
        /// </summary>
        /// <param name="face">a revolved face</param>
        /// <returns>Revit revolved face</returns>
        public Face Create(IFace face, out CombinableElement revitSolidElement)
        {
            // Input that is not a revolved face raises ArgumentException before any matching, and
            // it is not reported to the log writer.
            RevolvedFace revolvedface = face as RevolvedFace;
            if (revolvedface == null)
            {
                throw new ArgumentException("input face is not a revolved face");
            }
            var faces = CreateMultiple(revolvedface, out revitSolidElement);
            if (faces == null || faces.Count() == 0)
            {
                return null;
            }
            // When several faces match, the first one in the manager's order is returned.
            return faces.First();
        }


        public IEnumerable<Face> CreateMultiple(IFace face, out CombinableElement revitSolidElement)
        {
            RevolvedFace revolvedface = face as RevolvedFace;
            if (revolvedface == null)
            {
                throw new ArgumentException("input face is not a revolved face");
            }
            try
            {
                // revitSolidElement is set by the matching manager and passed straight back to the
                // caller.
                var faces = _revitMatchingManager.GetMatchedFaces(revolvedface, out revitSolidElement);

                // A null or empty match becomes an error with its own code, so callers of
                // CreateMultiple never receive an empty sequence.
                if (faces == null || faces.Count() == 0)
                {
                    throw new RevolvedFaceCreatorException("RevolvedFaceCreator.Create: Model face can not be matched.", ErrorDefinition.ErrorCode.RevolvedFaceCreatorFailedToCreateFace);
                }

                return faces;
            }
            catch (RevolvedFaceCreatorException revolvedFaceCreatorException)
            {
                // The error is logged against the source face id before being rethrown to the
                // caller.
                _logWriter.ReportError(revolvedface.Id, revolvedFaceCreatorException.ErrorCode, revolvedFaceCreatorException.Message);
                throw;
            }

        }
    }
}
