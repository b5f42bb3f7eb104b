using System.Collections.Generic;

using Autodesk.Inventor.RFATranslator.Translate.Component;

using Autodesk.Revit.DB;
using PlanarFace = Autodesk.Revit.DB.PlanarFace;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Interface to access and manage matched entity between Inventor and Revit.
    /// </summary>
    internal interface IRevitMatchingManager
    {
        /// <summary>
        /// Gets matched face of specified Inventor face.
        /// </summary>
        /// <param name="face">The Inventor face.</param>
        /// <returns>The Revit face.</returns>
        Face GetMatchedFace(IFace face);

        /// <summary>
        /// Gets matched face of specified Inventor face.
        /// </summary>
        /// <param name="face">The Inventor face.</param>
        /// <param name="revitSolidElement">Revit solid element owns the returned face.</param>
        /// <returns>The Revit face.</returns>
        Face GetMatchedFace(IFace face, out CombinableElement revitSolidElement);

        /// <summary>
        /// Gets matched faces of one Inventor face
        /// </summary>
        /// <param name="face">The Inventor face.</param>
        /// <param name="revitSolidElement">Revit solid element owns the returned faces.</param>
        /// <returns>The Revit faces.</returns>
        IEnumerable<Face> GetMatchedFaces(IFace face, out CombinableElement revitSolidElement);

        /// <summary>
        /// Gets matched edge on specified revit planar face for given Inventor edge geometry.
        /// </summary>
        /// <param name="edgeGeometry">The Inventor entity that defines geometry of a edge.</param>
        /// <param name="revitPlanarFace">The Revit planar face.</param>
        /// <returns>The Revit edge</returns>
        Edge GetMatchedEdgeOnPlanarFace(Geometry edgeGeometry, PlanarFace revitPlanarFace);
    }
}
