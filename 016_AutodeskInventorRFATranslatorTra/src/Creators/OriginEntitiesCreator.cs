/*
 * Maps each origin reference plane of the component onto the Revit origin reference plane that
 * shares its normal axis. Create walks the element list and sends each element through dynamic
 * dispatch to a CreateByType overload chosen by its runtime type. When the Revit plane faces the
 * same way, the component plane id is registered against that plane. When it faces the opposite
 * way, a new Revit reference plane is created and aligned to the origin plane in a dimensioning
 * view. The collaborators are set once in the constructor and only read afterwards.
 */
#region Namespaces
using System.Collections.Generic;
using Microsoft.CSharp.RuntimeBinder;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
#endregion

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class OriginEntitiesCreator : IOriginEntitiesCreator
    {
        public OriginEntitiesCreator(IRevitElementManager revitElementMgr, 
            IRevitObjectFactory revitObjectFactory,
            IRevitReferencePlaneUtil revitReferecePlaneUtil,
            IRevitViewUtil revitViewUtil, IXYZCreator xyzCreator, IReferencePlaneCreator referencePlaneCreator)
        {
            _revitElementMgr = revitElementMgr;
            _revitObjectFactory = revitObjectFactory;
            _revitReferencePlaneUtil = revitReferecePlaneUtil;
            _revitViewUtil = revitViewUtil;
            _xyzCreator = xyzCreator;
            _referencePlaneCreator = referencePlaneCreator;
        }

        /// <summary>
        /// Elements are handled in enumeration order, and a failure on one stops the loop, so
        /// earlier elements stay registered or created.
        /// </summary>
        public void Create(IEnumerable<Element> originEntities)
        {
            foreach(Element originEntity in originEntities)
                Create(originEntity);
        }

        #region Private members

        /// <summary>
        /// Binding on the runtime type means only ReferencePlane elements find an overload; any
        /// other element type raises RuntimeBinderException, which callers see as
        /// NotSupportedException.
        /// </summary>
        private void Create(dynamic originEntity)
        {
            try
            {
                CreateByType(originEntity);
            }
            catch (RuntimeBinderException)
            {
                throw new System.NotSupportedException("OriginEntitiesCreator.Create(dynamic originEntity)");
            }
        }

        private void CreateByType(ReferencePlane referencePlane)
        {
            Autodesk.Revit.DB.XYZ refPlaneNormal = _xyzCreator.Create(referencePlane.Plane.Normal);

            Autodesk.Revit.DB.ReferencePlane originRPlane =
                _revitReferencePlaneUtil.GetOriginReferencePlane(refPlaneNormal);

            if (null == originRPlane)
            {
                // This is System.ApplicationException, not the Revit exception type that the other
                // creators alias under the same name.
                throw new System.ApplicationException(
                    string.Format("OriginEntitiesCreator.CreateByType(ReferencePlane referencePlane)"));
            }
            else
            {
                // Example: a component normal of (0,0,-1) against an origin normal of (0,0,1)
                // takes the second branch. A normal matching neither direction takes no branch, so
                // the element is neither registered nor aligned.
                if (originRPlane.Normal.IsAlmostEqualTo(refPlaneNormal))
                {
                    _revitElementMgr.RegisterReferencePlane(referencePlane.Id, originRPlane);
                }
                else if (originRPlane.Normal.Negate().IsAlmostEqualTo(refPlaneNormal))
                {
                    Autodesk.Revit.DB.ReferencePlane revitRefPlane = _referencePlaneCreator.Create(referencePlane);

                    Autodesk.Revit.DB.View view = _revitViewUtil.GetDimensioningViewByCutDirection(refPlaneNormal);

                    _revitObjectFactory.NewAlignment(view, RevitAPIWrapper.ReferenceOfReferencePlane(originRPlane), RevitAPIWrapper.ReferenceOfReferencePlane(revitRefPlane));
                }
             }
        }
        #endregion

        #region Private members
        private readonly IRevitElementManager _revitElementMgr;
        private readonly IRevitObjectFactory _revitObjectFactory;
        private readonly IRevitReferencePlaneUtil _revitReferencePlaneUtil;
        private readonly IRevitViewUtil _revitViewUtil;
        private readonly IXYZCreator _xyzCreator;
        private readonly IReferencePlaneCreator _referencePlaneCreator;
        #endregion
    } // OriginEntitiesCreator
}
