/*
 * Resolves a component planar face to the matching face or faces of the Revit solid, using the
 * matching manager. Single-face Create also ties the face to its aligned reference plane when the
 * component names one. A plane the Revit element manager already knows is left as it is; otherwise
 * the plane is created and aligned to the face. Match and alignment failures become
 * PlanarFaceCreatorException, which is logged against the face id and rethrown.
 */
#region Namespaces
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
#endregion

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class PlanarFaceCreator : IPlanarFaceCreator
    {
        private readonly ElementManager _elementManager;
        private readonly IRevitElementManager _revitElementManager;
        private readonly IRevitMatchingManager _revitMatchingManager;
        private readonly IRevitObjectFactory _revitObjectFactory;
        private readonly IRevitViewUtil _revitViewUtil;
        private readonly IReferencePlaneCreator _referencePlaneCreator;
        private readonly ICreatorLogWriter _logWriter;

        public PlanarFaceCreator(ElementManager elementManager, IRevitElementManager revitElementManager,
                                 IRevitMatchingManager revitMatchingManager, IRevitObjectFactory revitObjectFactory,
                                 IRevitViewUtil revitViewUtil, IReferencePlaneCreator referencePlaneCreator, 
                                 ICreatorLogWriter logWriter)
        {
            _elementManager = elementManager;
            _revitElementManager = revitElementManager;
            _revitMatchingManager = revitMatchingManager;
            _revitObjectFactory = revitObjectFactory;
            _revitViewUtil = revitViewUtil;
            _referencePlaneCreator = referencePlaneCreator;
            _logWriter = logWriter;
        }

        /// <summary>
        /// For callers that do not need the matched solid element; the out value is discarded.
        /// </summary>
        public Autodesk.Revit.DB.Face Create(Component.IFace face)
        {
            Autodesk.Revit.DB.CombinableElement revitSolidElement;

            return Create(face, out revitSolidElement);
        }

        /// <summary>
        /// A PlanarFace is passed on as an IFace, so only a null argument can fail the type check
        /// in the main overload.
        /// </summary>
        public Autodesk.Revit.DB.Face Create(Component.PlanarFace planarFace)
        {
            Autodesk.Revit.DB.CombinableElement revitSolidElement;

            return Create(planarFace, out revitSolidElement);
        }

        /// <summary>
        /// A non-planar face is rejected with ArgumentException before the try block, so it is not
        /// logged.
        /// </summary>
        public Autodesk.Revit.DB.Face Create(Component.IFace face, out CombinableElement revitSolidElement)
        {
            var planarFace = face as Component.PlanarFace;
            if (planarFace == null)
                throw new ArgumentException("input face is not a planar face");

            try
            {
                Autodesk.Revit.DB.Face revitFace = _revitMatchingManager.GetMatchedFace(planarFace, out revitSolidElement);

                if (null == (GeometryObject)revitFace)
                {
                    throw new PlanarFaceCreatorException( "PlanarFaceCreator.Create: Model face can not be matched.", Component.ErrorDefinitions.ErrorCode.PlanarFaceCreationFailure);
                }
                // A face with no aligned reference plane id needs no alignment, so the matched
                // face is returned at once.
                if (Component.Element.InvalidId == planarFace.AlignedRefPlaneId)
                {
                    return revitFace;
                }

                try
                {
                    Autodesk.Revit.DB.ReferencePlane revitRefPlane = _revitElementManager.FindReferencePlane(planarFace.AlignedRefPlaneId);
                    // A plane already known to the Revit element manager gets no new alignment
                    // here. Only a newly created plane is aligned to the face, in the view chosen
                    // by its normal as the cut direction.
                    if (revitRefPlane == null)
                    {
                        revitRefPlane = _referencePlaneCreator.Create(_elementManager.FindElement(planarFace.AlignedRefPlaneId) as Component.ReferencePlane);
                        
                        _revitObjectFactory.NewAlignment(_revitViewUtil.GetDimensioningViewByCutDirection(revitRefPlane.Normal), RevitAPIWrapper.ReferenceOfReferencePlane(revitRefPlane), revitFace.Reference);
                    }
                }
                catch (ReferencePlaneCreatorException ex)
                {
                    // These exceptions are thrown inside the outer try, so the outer catch logs
                    // them as well.
                    throw new PlanarFaceCreatorException( "PlanarFaceCreator.Create: aligned ref. plane can't be created.", ex, Component.ErrorDefinitions.ErrorCode.PlanarFaceCreationFailure);
                }
                catch (TransactionFailException ex)
                {
                    throw new PlanarFaceCreatorException( "PlanarFaceCreator.Create: Revit API error.", ex, Component.ErrorDefinitions.ErrorCode.PlanarFaceCreationFailure);
                }
                catch (ApplicationException ex)
                {
                    throw new PlanarFaceCreatorException("PlanarFaceCreator.Create: Revit API error.", ex, Component.ErrorDefinitions.ErrorCode.PlanarFaceCreationFailure);
               }
                return revitFace;
            }
            catch (PlanarFaceCreatorException ex)
            {
                // throw; rethrows the same exception, so the caller keeps its error code and stack
                // trace.
                _logWriter.ReportError(planarFace.Id, ex.ErrorCode, ex.Message );
                throw;
            }
        }

        /// <summary>
        /// Returns every face the matching manager pairs with the component face, and does no
        /// reference plane alignment.
        /// </summary>
        public IEnumerable<Autodesk.Revit.DB.Face> CreateMultiple(Component.IFace face, out CombinableElement revitSolidElement)
        {
            var planarFace = face as Component.PlanarFace;
            if (planarFace == null)
                throw new ArgumentException("input face is not a planar face");

            try
            {
                IEnumerable<Autodesk.Revit.DB.Face> revitFaces = _revitMatchingManager.GetMatchedFaces( planarFace, out revitSolidElement);

                // Count() walks the sequence to reject an empty match. The sequence is then
                // returned unchanged.
                if (null == revitFaces || revitFaces.Count()==0)
                    throw new PlanarFaceCreatorException("PlanarFaceCreator.Create: Model face can not be matched.", Component.ErrorDefinitions.ErrorCode.PlanarFaceCreationFailure);
         
                return revitFaces;
            }
            catch (PlanarFaceCreatorException ex)
            {
                _logWriter.ReportError(planarFace.Id, ex.ErrorCode, ex.Message);
                throw;
            }
        }
    }
}
