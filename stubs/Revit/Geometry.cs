// Stand-in for the BIM host's API: points, transforms, planes, curves, faces, edges and solids.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public class APIObject : IDisposable
    {
        /// <summary>
        /// Dispose does nothing in this stub, whereas Revit's APIObject releases the native object
        /// behind it.
        /// </summary>
        public void Dispose() { }
    }

    public class XYZ
    {
        public static readonly XYZ Zero = new XYZ(0, 0, 0), BasisX = new XYZ(1, 0, 0), BasisY = new XYZ(0, 1, 0), BasisZ = new XYZ(0, 0, 1);
        public XYZ(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public double this[int i] { get { return i == 0 ? X : i == 1 ? Y : Z; } }
        public XYZ Add(XYZ v) { return new XYZ(X + v.X, Y + v.Y, Z + v.Z); }
        public XYZ Subtract(XYZ v) { return new XYZ(X - v.X, Y - v.Y, Z - v.Z); }
        public XYZ Multiply(double s) { return new XYZ(X * s, Y * s, Z * s); }
        public XYZ Divide(double s) { return Multiply(1 / s); }
        public XYZ Negate() { return Multiply(-1); }
        public double GetLength() { return Math.Sqrt(DotProduct(this)); }
        public double DistanceTo(XYZ p) { return Subtract(p).GetLength(); }
        public XYZ Normalize() { double l = GetLength(); return l < 1e-12 ? this : Divide(l); }
        public double DotProduct(XYZ v) { return X * v.X + Y * v.Y + Z * v.Z; }
        public XYZ CrossProduct(XYZ v) { return new XYZ(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X); }
        public double AngleTo(XYZ v) { return Math.Acos(Math.Max(-1, Math.Min(1, Normalize().DotProduct(v.Normalize())))); }
        public bool IsZeroLength() { return GetLength() < 1e-9; }
        public bool IsAlmostEqualTo(XYZ v) { return DistanceTo(v) < 1e-9; }
        public bool IsAlmostEqualTo(XYZ v, double tolerance) { return DistanceTo(v) < tolerance; }
        public static XYZ operator +(XYZ a, XYZ b) { return a.Add(b); }
        public static XYZ operator -(XYZ a, XYZ b) { return a.Subtract(b); }
        public static XYZ operator -(XYZ a) { return a.Negate(); }
        public static XYZ operator *(XYZ a, double s) { return a.Multiply(s); }
        public static XYZ operator *(double s, XYZ a) { return a.Multiply(s); }
        public override string ToString() { return "(" + Math.Round(X, 9) + ", " + Math.Round(Y, 9) + ", " + Math.Round(Z, 9) + ")"; }
    }

    public class Transform : APIObject
    {
        public static Transform Identity { get { return new Transform(); } }
        public static Transform CreateTranslation(XYZ v) { return new Transform { Origin = v }; }
        public XYZ Origin { get; set; } = XYZ.Zero;
        public XYZ BasisX { get; set; } = XYZ.BasisX;
        public XYZ BasisY { get; set; } = XYZ.BasisY;
        public XYZ BasisZ { get; set; } = XYZ.BasisZ;
        public XYZ OfVector(XYZ v) { return BasisX * v.X + BasisY * v.Y + BasisZ * v.Z; }
        public XYZ OfPoint(XYZ p) { return Origin + OfVector(p); }
        public Transform Multiply(Transform t) { return new Transform { Origin = OfPoint(t.Origin), BasisX = OfVector(t.BasisX), BasisY = OfVector(t.BasisY), BasisZ = OfVector(t.BasisZ) }; }
        public Transform Inverse
        {
            get
            {
                // The inverse transposes the basis, which is right only for orthonormal bases;
                // Revit's Inverse also inverts scaled transforms.
                var inv = new Transform { BasisX = new XYZ(BasisX.X, BasisY.X, BasisZ.X), BasisY = new XYZ(BasisX.Y, BasisY.Y, BasisZ.Y), BasisZ = new XYZ(BasisX.Z, BasisY.Z, BasisZ.Z) };
                inv.Origin = inv.OfVector(Origin).Negate();
                return inv;
            }
        }
    }

    public class Plane : APIObject
    {
        public static Plane CreateByNormalAndOrigin(XYZ normal, XYZ origin)
        {
            XYZ n = normal.Normalize();
            XYZ x = (Math.Abs(n.Z) < 0.9 ? XYZ.BasisZ : XYZ.BasisX).CrossProduct(n).Normalize();
            return new Plane { Normal = n, Origin = origin, XVec = x, YVec = n.CrossProduct(x) };
        }
        public XYZ Normal { get; private set; }
        public XYZ Origin { get; private set; }
        public XYZ XVec { get; private set; }
        public XYZ YVec { get; private set; }
    }

    public class Reference : APIObject
    {
        public Reference(Element element) { ElementId = element.Id; Target = element; }
        internal Reference(Element element, GeometryObject target) { ElementId = element.Id; Target = target; }
        public ElementId ElementId { get; }
        /// <summary>The element or geometry object referred to.</summary>
        public object Target { get; }
    }

    public class GeometryObject : APIObject { }

    public abstract class Curve : GeometryObject
    {
        public Reference Reference { get; internal set; }
        public abstract XYZ GetEndPoint(int index);
        /// <summary>The point at the normalized parameter (0 start, 1 end).</summary>
        public abstract XYZ Evaluate(double parameter, bool normalized);
        public abstract Curve CreateTransformed(Transform t);
        public virtual double Length { get { return GetEndPoint(0).DistanceTo(GetEndPoint(1)); } }

        /// <summary>Compares two curves by their end points (and their kind).</summary>
        public SetComparisonResult Intersect(Curve other)
        {
            XYZ a0 = GetEndPoint(0), a1 = GetEndPoint(1), b0 = other.GetEndPoint(0), b1 = other.GetEndPoint(1);
            if (GetType() == other.GetType() && ((a0.IsAlmostEqualTo(b0) && a1.IsAlmostEqualTo(b1)) || (a0.IsAlmostEqualTo(b1) && a1.IsAlmostEqualTo(b0))))
                return SetComparisonResult.Equal;
            // Only shared end points count as Overlap here, and Subset or Superset is never
            // returned; Revit's Intersect also finds curves that cross between their ends and
            // curves that partly coincide.
            if (new[] { a0, a1 }.Any(p => new[] { b0, b1 }.Any(q => p.IsAlmostEqualTo(q)))) return SetComparisonResult.Overlap;
            return SetComparisonResult.Disjoint;
        }
    }

    public class Line : Curve
    {
        XYZ p0, p1;
        /// <summary>
        /// There is no length check here; Revit throws when the two points are closer than its
        /// short-curve tolerance.
        /// </summary>
        public static Line CreateBound(XYZ p0, XYZ p1) { return new Line { p0 = p0, p1 = p1 }; }
        public override XYZ GetEndPoint(int index) { return index == 0 ? p0 : p1; }
        /// <summary>
        /// The normalized flag is ignored and the parameter is always read as normalized, whereas
        /// Revit reads an unnormalized parameter as the curve's raw parameter.
        /// </summary>
        public override XYZ Evaluate(double t, bool normalized) { return p0 + (p1 - p0) * t; }
        public XYZ Origin { get { return p0; } }
        public XYZ Direction { get { return (p1 - p0).Normalize(); } }
        public override Curve CreateTransformed(Transform t) { return CreateBound(t.OfPoint(p0), t.OfPoint(p1)); }
    }

    /// <summary>A circular arc (or full circle) given by center, radius, its plane's axes and the angle range.</summary>
    public class Arc : Curve
    {
        double a0, a1;
        public XYZ Center { get; private set; }
        public double Radius { get; private set; }
        public XYZ XDirection { get; private set; }
        public XYZ YDirection { get; private set; }
        public XYZ Normal { get { return XDirection.CrossProduct(YDirection); } }
        XYZ At(double a) { return Center + XDirection * (Radius * Math.Cos(a)) + YDirection * (Radius * Math.Sin(a)); }
        public override XYZ GetEndPoint(int index) { return At(index == 0 ? a0 : a1); }
        /// <summary>
        /// The normalized flag is ignored here too.
        /// </summary>
        public override XYZ Evaluate(double t, bool normalized) { return At(a0 + (a1 - a0) * t); }
        public override double Length { get { return Radius * (a1 - a0); } }

        /// <summary>
        /// Radius and angle order go unchecked here; Revit rejects a non-positive radius and an end
        /// angle not above the start angle.
        /// </summary>
        public static Arc Create(Plane plane, double radius, double startAngle, double endAngle)
        {
            return new Arc { Center = plane.Origin, Radius = radius, XDirection = plane.XVec, YDirection = plane.YVec, a0 = startAngle, a1 = endAngle };
        }

        public static Arc Create(XYZ end0, XYZ end1, XYZ pointOnArc)
        {
            XYZ u = end1 - end0, v = pointOnArc - end0, n = u.CrossProduct(v);
            if (n.IsZeroLength()) throw new Exceptions.ArgumentException("The points are collinear.");
            XYZ c = end0 + (v.CrossProduct(n) * u.DotProduct(u) + n.CrossProduct(u) * v.DotProduct(v)) * (1 / (2 * n.DotProduct(n)));
            XYZ x = (end0 - c).Normalize(), y = n.Normalize().CrossProduct(x);
            Func<XYZ, double> angle = p => { double a = Math.Atan2((p - c).DotProduct(y), (p - c).DotProduct(x)); return a < 0 ? a + 2 * Math.PI : a; };
            return new Arc { Center = c, Radius = (end0 - c).GetLength(), XDirection = x, YDirection = y, a0 = 0, a1 = angle(end1) };
        }

        public override Curve CreateTransformed(Transform t)
        {
            // The radius is carried over unchanged, while Revit scales the arc along with a
            // scaling transform.
            return new Arc { Center = t.OfPoint(Center), Radius = Radius, XDirection = t.OfVector(XDirection), YDirection = t.OfVector(YDirection), a0 = a0, a1 = a1 };
        }
    }

    public class Edge : GeometryObject
    {
        readonly Curve curve;
        public Edge(Curve curve) { this.curve = curve; }
        public Reference Reference { get; internal set; }
        public Curve AsCurve() { return curve; }
    }

    public class ListArray<T> : APIObject, IEnumerable<T>
    {
        protected readonly List<T> items = new List<T>();
        public void Append(T item) { items.Add(item); }
        public int Size { get { return items.Count; } }
        public bool IsEmpty { get { return items.Count == 0; } }
        public T this[int index] { get { return items[index]; } }
        public IEnumerator<T> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    public class EdgeArray : ListArray<Edge> { }
    public class EdgeArrayArray : ListArray<EdgeArray> { }
    public class FaceArray : ListArray<Face> { }
    public class CurveArray : ListArray<Curve> { }
    public class CurveArrArray : ListArray<CurveArray> { }
    public class ReferenceArray : ListArray<Reference> { }
    public class ReferenceArrayArray : ListArray<ReferenceArray> { }
    public class CombinableElementArray : ListArray<CombinableElement> { }
    public class CurveLoop : ListArray<Curve> { }

    public abstract class Face : GeometryObject
    {
        public Reference Reference { get; internal set; }
        public EdgeArrayArray EdgeLoops { get; } = new EdgeArrayArray();
        public ElementId MaterialElementId { get; internal set; } = ElementId.InvalidElementId;
    }

    public class PlanarFace : Face
    {
        public XYZ FaceNormal { get; internal set; }
        public XYZ Origin { get; internal set; }
    }

    public class CylindricalFace : Face
    {
        internal double radius;
        public XYZ Axis { get; internal set; }
        public XYZ Origin { get; internal set; }
        /// <summary>The radius vector in the given direction (0 or 1) of the face's base.</summary>
        public XYZ get_Radius(int index) { XYZ x = (Math.Abs(Axis.Normalize().Z) < 0.9 ? XYZ.BasisZ : XYZ.BasisX).CrossProduct(Axis).Normalize(); return (index == 0 ? x : Axis.Normalize().CrossProduct(x)) * radius; }
    }

    /// <summary>
    /// ConicalFace derives from CylindricalFace here but from Face in Revit, so a type test for
    /// CylindricalFace also matches conical faces in this stub.
    /// </summary>
    public class ConicalFace : CylindricalFace
    {
        public double HalfAngle { get; internal set; }
    }

    public class RevolvedFace : Face
    {
        public Curve Curve { get; internal set; }
        public XYZ Axis { get; internal set; }
        public XYZ Origin { get; internal set; }
    }

    public class Solid : GeometryObject
    {
        public FaceArray Faces { get; } = new FaceArray();
        public EdgeArray Edges { get; } = new EdgeArray();
    }

    public class GeometryElement : GeometryObject, IEnumerable<GeometryObject>
    {
        internal readonly List<GeometryObject> objects = new List<GeometryObject>();
        public IEnumerator<GeometryObject> GetEnumerator() { return objects.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return objects.GetEnumerator(); }
    }

    public class Options : APIObject
    {
        public bool ComputeReferences { get; set; }
        public bool IncludeNonVisibleObjects { get; set; }
        public View View { get; set; }
    }

    public class BoundingBoxXYZ : APIObject
    {
        public Transform Transform { get; set; } = Transform.Identity;
        public XYZ Min { get; set; } = XYZ.Zero;
        public XYZ Max { get; set; } = XYZ.Zero;
    }
}
