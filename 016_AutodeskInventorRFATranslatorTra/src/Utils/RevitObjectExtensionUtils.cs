using Autodesk.Revit.DB;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Plane = Autodesk.Revit.DB.Plane;
using PlanarFace = Autodesk.Revit.DB.PlanarFace;
using ReferencePlane = Autodesk.Revit.DB.ReferencePlane;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Extension methods for Autodesk.Revit.DB, some methods will extend the original behavior of Revit.
    /// </summary>
    public static class RevitObjectExtensionUtils
    {
        /// <summary>
        /// Determines whether the specified <see cref="Autodesk.Revit.DB.Face"/> instance is co-planar 
        /// (in the same plane) with a <see cref="Autodesk.Revit.DB.ReferencePlane"/> instance.
        /// </summary>
        /// <param name="face">The <see cref="Autodesk.Revit.DB.Face"/> instance.</param>
        /// <param name="refPlane">The <see cref="Autodesk.Revit.DB.ReferencePlane"/> instance.</param>
        /// <returns>Whether the specified <see cref="Autodesk.Revit.DB.Face"/> instance 
        /// is co-planar(in the same plane) with the specified <see cref="Autodesk.Revit.DB.ReferencePlane"/> instance.
        /// </returns>
        /// <seealso cref="Autodesk.Revit.DB.Face"/>
        /// <seealso cref="Autodesk.Revit.DB.ReferencePlane"/>
        public static bool IsCoplanar(this Face face, ReferencePlane refPlane)
        {
            // A curved face never counts as coplanar, so it returns false.
            var planarFace = face as PlanarFace;
            if (null == planarFace)
            {
                return false;
            }
            // The cross product is zero for normals pointing the same way or opposite ways, so
            // face orientation does not matter.
            XYZ faceNormal = RevitAPIWrapper.NormalOfPlanarFace(planarFace);
            Plane planePoint = RevitAPIWrapper.PlaneOfReferencePlane(refPlane);

            // whether the faceNormal and refPlaneNormal are parralel
            if (!faceNormal.CrossProduct(planePoint.Normal).IsZeroLength())
            {
                return false;
            }

            // whether the vector "P1P2" is perpendicular to the faceNormal, where P1 is planarFace.Origin and P2 is refPlane.Origin
            XYZ vectTemp = (planarFace.Origin.Subtract(planePoint.Origin));
            // Parallel normals only prove the planes are parallel. The offset between the origins
            // must also lie in the plane. With origins (0,0,5) and (0,0,0) and normal Z, the dot
            // product is 5, so the face is not coplanar.
            return vectTemp.DotProduct(faceNormal).IsAlmostEqualTo(0);
        }
    }
}
