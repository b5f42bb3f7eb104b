/*
 * Turns component reference planes into Revit reference planes, caching each one by component id
 * in the Revit element manager. For a plane driven by another plane, Create first creates the
 * driver recursively, then its own plane, then a dimension between them tied to the driving family
 * parameter. CreateByPlane derives two more points on the plane from its root point and normal,
 * picks a view from the normal, and builds the plane through the object factory. It returns null
 * when no view is found.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Autodesk.Inventor.RFATranslator.Translate.Component;
    using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
    using Autodesk.Revit.DB;
    using ComputeError = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions.ErrorCode;
    using Plane = Autodesk.Inventor.RFATranslator.Translate.Component.Plane;
    using Point = Autodesk.Inventor.RFATranslator.Translate.Component.Point;
    using ReferencePlane = Autodesk.Revit.DB.ReferencePlane;

    internal class ReferencePlaneCreator : IReferencePlaneCreator
    {
        private ElementManager _elementManager = null;
        private IRevitElementManager _revitElementManager = null;
        private IRevitObjectFactory _revitObjectFactory = null;
        private IRevitViewUtil _revitViewUtil = null;
        private IXYZCreator _xyzCreator = null;
        private ICreatorLogWriter _logWriter = null;

        public ReferencePlaneCreator(ElementManager elementManager, IRevitElementManager revitElementManager, IRevitObjectFactory revitObjectFactory, IRevitViewUtil revitViewUtil, IXYZCreator xyzCreator, ICreatorLogWriter logWriter)
        {
            _elementManager = elementManager;
            _revitElementManager = revitElementManager;
            _revitObjectFactory = revitObjectFactory;
            _revitViewUtil = revitViewUtil;
            _xyzCreator = xyzCreator;
            _logWriter = logWriter;
        }

        public ReferencePlane Create(Component.ReferencePlane referencePlane)
        {
            // A plane already registered for this id is returned as is, so repeated or recursive
            // requests reuse one Revit plane.
            ReferencePlane revitReferencePlane = _revitElementManager.FindReferencePlane(referencePlane.Id);
            if (revitReferencePlane != null)
            {
                return revitReferencePlane;
            }
            try
            {
                ReferencePlane refPlaneToDriveThis = null;
                Component.ReferencePlane.DrivenByDefinition drivenByDef = null;
                // Only a DrivenBy definition is cast; any other definition type leaves drivenByDef
                // null and makes a plain plane.
                if (referencePlane.Definition.Type == Component.ReferencePlane.ReferencePlaneDefinition.DefinitionType.DrivenBy)
                {
                    drivenByDef = referencePlane.Definition as Component.ReferencePlane.DrivenByDefinition;
                }
                if (drivenByDef != null)
                {
                    var driverRefPlane = _elementManager.FindElement<Component.ReferencePlane>(drivenByDef.DrivenByRefPlaneId);
                    // The driver is built first, depth first through chains of driven planes, so
                    // it exists before the dimension is placed.
                    refPlaneToDriveThis = Create(driverRefPlane);
                }

                revitReferencePlane = CreateByPlane(referencePlane.Plane);
                // The result is registered even when CreateByPlane returned null; the check below
                // then skips the dimension.
                _revitElementManager.RegisterReferencePlane(referencePlane.Id, revitReferencePlane);

                if (revitReferencePlane != null && refPlaneToDriveThis != null && drivenByDef != null)
                {
                    FamilyParameter parameter = _revitElementManager.FindFamilyParameter(drivenByDef.DrivenParameterId);
                    try
                    {
                        Autodesk.Revit.DB.Plane plane = RevitAPIWrapper.PlaneOfReferencePlane(revitReferencePlane);
                        // The dimension goes in the view chosen by the new plane's normal.
                        View dimensioningView = _revitViewUtil.GetDimensioningViewByCutDirection(plane.Normal);
                        // The dimension links the new plane to its driver and is labeled with the
                        // driving family parameter.
                        _revitObjectFactory.NewDimension(dimensioningView, revitReferencePlane, refPlaneToDriveThis, parameter);
                    }
                    catch (TransactionFailException)
                    {
                    }
                    catch (Autodesk.Revit.Exceptions.ApplicationException)
                    {
                    }
                }
                return revitReferencePlane;
            }
            catch (ReferencePlaneCreatorException e)
            {
                // Only ReferencePlaneCreatorException is logged, under this plane's id, before
                // being rethrown with its stack intact.
                _logWriter.ReportError(referencePlane.Id, e.ErrorCode, e.Message);
                throw;
            }
        }

        public virtual ReferencePlane CreateByPlane(Plane plane)
        {
            // Offset used to step away from the root point along two axes.
            const double scalar = 3.0;
            // create two points that guaranteed to be away from the RootPoint w/o same normal as the plane's Normal
            Point p1 = null;
            Point p2 = null;
            Vector normal = plane.Normal;
            // Each branch solves n·(p − root) = 0, dividing by the first normal component that
            // IsZero does not treat as zero. For example, normal (1,1,0) and root (0,0,0) give p1
            // = (−3,3,0) and p2 = (0,0,3).
            if (!normal.X.IsZero())
            {
                // The X offset −3·nY/nX cancels the +3 step in Y, so p1 stays on the plane.
                p1 = new Point()
                {
                    X = plane.RootPoint.X - scalar * normal.Y / normal.X,
                        Y = plane.RootPoint.Y + scalar,
                        Z = plane.RootPoint.Z
                };
                p2 = new Point()
                {
                    X = plane.RootPoint.X - scalar * normal.Z / normal.X,
                        Y = plane.RootPoint.Y,
                        Z = plane.RootPoint.Z + scalar
                };
            }
            else if (!normal.Y.IsZero())
            {
                // Here nX counts as zero, so p1 steps mostly along X and p2 along Z, with Y chosen
                // to keep both points on the plane.
                p1 = new Point()
                {
                    X = plane.RootPoint.X + scalar,
                        Y = plane.RootPoint.Y - scalar * normal.X / normal.Y,
                        Z = plane.RootPoint.Z
                };
                p2 = new Point()
                {
                    X = plane.RootPoint.X,
                        Y = plane.RootPoint.Y - scalar * normal.Z / normal.Y,
                        Z = plane.RootPoint.Z + scalar
                };
            }
            else if (!normal.Z.IsZero())
            {
                // Reached only when X and Y count as zero; for normal (0,0,1) and root (0,0,0)
                // this gives p1 = (3,0,0) and p2 = (0,3,0).
                p1 = new Point()
                {
                    X = plane.RootPoint.X + scalar,
                        Y = plane.RootPoint.Y,
                        Z = plane.RootPoint.Z - scalar * normal.X / normal.Z
                };
                p2 = new Point()
                {
                    X = plane.RootPoint.X,
                        Y = plane.RootPoint.Y + scalar,
                        Z = plane.RootPoint.Z - scalar * normal.Y / normal.Z
                };
            }
            else
            {
                // A normal with all three components zero cannot give a plane; this throw comes
                // before the try below and keeps the compute-failed code.
                throw new ReferencePlaneCreatorException("ReferencePlaneCreator.CreateByPlane: Plane does not have a valid Normal!", ComputeError.MESSAGE_CODE_REFERENCE_PLANE_COMPUTE_FAILED);
            }
            try
            {
                XYZ rootPoint = _xyzCreator.Create(plane.RootPoint);
                XYZ point1 = _xyzCreator.Create(p1);
                XYZ point2 = _xyzCreator.Create(p2);
                XYZ planeNormal = _xyzCreator.Create(plane.Normal);
                // The view is chosen from the normal; with no view, no plane is created and null
                // is returned.
                View view = _revitViewUtil.GetDimensioningViewByCutDirection(planeNormal);

                ReferencePlane revitReferencePlane = null;
                if (view != null)
                {
                    revitReferencePlane = _revitObjectFactory.NewReferencePlaneByPoints(rootPoint, point1, point2, planeNormal, view);
                }
                return revitReferencePlane;
            }
            catch (XYZCreatorException e)
            {
                throw new ReferencePlaneCreatorException("ReferencePlaneCreator.CreateByPlane: failed to create XYZ", e, ComputeError.MESSAGE_CODE_REFERENCE_PLANE_COMPUTE_FAILED);
            }
            catch (TransactionFailException e)
            {
                throw new ReferencePlaneCreatorException("ReferencePlaneCreator.CreateByPlane: Revit API failed", e, ComputeError.MESSAGE_CODE_REFERENCE_PLANE_COMPUTE_FAILED);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException e)
            {
                throw new ReferencePlaneCreatorException("ReferencePlaneCreator.CreateByPlane: Revit API failed", e, ComputeError.MESSAGE_CODE_REFERENCE_PLANE_COMPUTE_FAILED);
            }
        }
    }
}
