/*
 * Builds a tiny solid cylinder at a connector point and returns the planar face that points along
 * the connector direction, giving callers a Revit face to attach to. CreateBaseCylinder clamps the
 * size and maps the direction and point through the transform. CreateCylinder then extrudes a
 * circle on a sketch plane, and FindBestFace scans the extrusion's geometry for the face whose
 * normal matches. Every Revit object is made through the injected factory.
 */
using System;
using System.Collections.Generic;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.Creation;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
	internal class ConnectorExtrusion
	{
		private const double ExtrusionHeight = 0.01;

		private const double MaxSize = 0.01;

		private IRevitObjectFactory _revitObjectFactory;

		public ConnectorExtrusion(IRevitObjectFactory revitObjectFactory)
		{
			_revitObjectFactory = revitObjectFactory;
		}

		public Face CreateBaseCylinder(double size, XYZ direction, XYZ point, Transform transform)
		{
			// The size is clamped to the range (0, MaxSize]: 0.5 becomes 0.01, 0.004 stays 0.004,
			// and zero or a negative value falls back to 0.01.
			if (size > 0.0)
			{
				size = Math.Min(size, MaxSize);
			}
			else
			{
				size = MaxSize;
			}
			XYZ worldDirection = transform.OfVector(direction);
			worldDirection.Normalize();
			XYZ origin = transform.OfPoint(point);
			// The negative height puts the solid behind the connector point. The cap whose outward
			// normal matches worldDirection is therefore the one lying at the connector point
			// itself.
			Extrusion solid = CreateCylinder(size, -ExtrusionHeight, worldDirection, origin);
			return FindBestFace(solid, worldDirection);
		}

		/// <summary>
		/// Returns the first planar face whose normal is within 1e-6 radians of the given normal.
		/// Returns null when no face matches, for example when the extrusion yields no Solid.
		/// </summary>
		private Face FindBestFace(Extrusion solid, XYZ normal)
		{
			Options options = _revitObjectFactory.NewGeometryOptions();
			// With ComputeReferences on, the returned face carries a Reference that later API
			// calls can use.
			options.ComputeReferences = true;
			options.IncludeNonVisibleObjects = true;
			List<PlanarFace> list = new List<PlanarFace>();
			GeometryElement geometry = solid.get_Geometry(options);
			foreach (GeometryObject item in geometry)
			{
				Solid geometrySolid = item as Solid;
				if (!(geometrySolid == null))
				{
					FaceArray faces = geometrySolid.Faces;
					foreach (Face face in faces)
					{
						if (face is PlanarFace && RevitAPIWrapper.NormalOfPlanarFace(face as PlanarFace).AngleTo(normal) < 1E-06)
						{
							list.Add(face as PlanarFace);
						}
					}
				}
			}
			if (list.Count <= 0)
			{
				return null;
			}
			return list[0];
		}

		/// <summary>
		/// The profile is one loop holding one full circle of the given radius. It lies on a plane
		/// through origin with the given normal and is extruded from offset 0 to height.
		/// </summary>
		private Extrusion CreateCylinder(double radius, double height, XYZ normal, XYZ origin)
		{
			Plane plane = _revitObjectFactory.NewPlane(normal, origin);
			CurveArrArray curveArrArray = new CurveArrArray();
			CurveArray curveArray = new CurveArray();
			curveArrArray.Append(curveArray);
			Arc curve = _revitObjectFactory.NewCircle(plane, radius);
			curveArray.Append(curve);
			SketchPlane sketchPlane = _revitObjectFactory.NewSketchPlane(plane);
			return _revitObjectFactory.NewExtrusion(sketchPlane, curveArrArray, 0.0, height, isSolid: true);
		}
	}
}
