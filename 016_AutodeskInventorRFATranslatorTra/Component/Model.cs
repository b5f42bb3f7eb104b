// The translator's data model: the part, its features, sketches, geometry, connectors and appearances
// that the invoker hands to the program (the project's own missing assembly, written from its callers).
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Inventor.RFATranslator.Translate.Component
{
    /// <summary>
    /// Root of every identified element. Because Id is a uint whose default is 0, an element whose
    /// Id was never set has Id equal to InvalidId.
    /// </summary>
    [Serializable] public class Element
    {
        public const uint InvalidId = 0;
        public uint Id { get; set; }
    }

    /// <summary>All elements of a part or derived substitute, found by id.</summary>
    [Serializable] public class ElementManager
    {
        public List<Element> Elements { get; set; } = new List<Element>();
        /// <summary>
        /// Appends the element without checking for duplicates and returns it with its own static
        /// type, so a caller can create, register and keep a typed reference in one expression.
        /// </summary>
        public T Add<T>(T element) where T : Element { Elements.Add(element); return element; }
        /// <summary>
        /// A linear search that returns the first element whose Id matches, or null. Looking up
        /// InvalidId returns the first element whose Id was never set, if there is one.
        /// </summary>
        public Element FindElement(uint id) { return Elements.FirstOrDefault(e => e.Id == id); }
        /// <summary>
        /// Returns null both when no element has the id and when the element found is not a T.
        /// </summary>
        public T FindElement<T>(uint id) where T : class { return FindElement(id) as T; }
    }

    [Serializable] public class Part
    {
        /// <summary>
        /// Every element of the part is registered here. Features, faces, sketches and planes point
        /// to each other by id and are resolved through this manager.
        /// </summary>
        public ElementManager ElementManager { get; set; } = new ElementManager();
        public List<Element> OriginEntities { get; set; } = new List<Element>();
        public string SingleFamilyType { get; set; }
        public List<Parameter> Parameters { get; set; } = new List<Parameter>();
        public List<Feature> Features { get; set; } = new List<Feature>();
        public List<BIMConnector> Connectors { get; set; } = new List<BIMConnector>();
        /// <summary>
        /// ConnectorLinks, BIMComponentDescription and AppearancesData have no initializer and stay
        /// null unless assigned, unlike the lists above.
        /// </summary>
        public List<BIMConnectorLink> ConnectorLinks { get; set; }
        public BIMComponentDescription BIMComponentDescription { get; set; }
        public AppearancesData AppearancesData { get; set; }
    }

    /// <summary>
    /// Has the same shape as Part minus features, origin entities and appearances, and adds
    /// CADFilePath for the derived substitute.
    /// </summary>
    [Serializable] public class DerivedSubstituteData
    {
        public ElementManager ElementManager { get; set; } = new ElementManager();
        public string SingleFamilyType { get; set; }
        public List<Parameter> Parameters { get; set; } = new List<Parameter>();
        public BIMComponentDescription BimComponentDescription { get; set; }
        public string CADFilePath { get; set; }
        public List<BIMConnector> Connectors { get; set; } = new List<BIMConnector>();
        public List<BIMConnectorLink> ConnectorLinks { get; set; }
    }

    [Serializable] public class Parameter : Element
    {
        public enum UnitsType { UT_Text, UT_YesNo, UT_Length, UT_Area, UT_Volume, UT_Angle, UT_Mass, UT_Density, UT_Time, UT_Velocity, UT_Force, UT_Pressure, UT_Temperature, UT_Energy, UT_Power, UT_ElectricalCurrent, UT_ElectricalVoltage, UT_Frequency, UT_GenericMeasurement }
        public string Name { get; set; }
        /// <summary>
        /// Which of TextValue, BooleanValue or NumericalValue holds the value is not enforced by
        /// this class. All three always exist with their defaults.
        /// </summary>
        public bool NeedExportToRevit { get; set; }
        public UnitsType Units { get; set; }
        public string TextValue { get; set; }
        public bool BooleanValue { get; set; }
        public double NumericalValue { get; set; }
        public bool IsFormulaExpression { get; set; }
        public string Expression { get; set; }
    }

    // Geometry
    [Serializable] public class Point
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        /// <summary>
        /// Returns p minus this. For example, from (1,2,3) to (4,6,3) gives (3,4,0), whose Length
        /// is 5.
        /// </summary>
        public Vector VectorTo(Point p) { return new Vector { X = p.X - X, Y = p.Y - Y, Z = p.Z - Z }; }
        /// <summary>
        /// Two points are equal when their distance is below the absolute tolerance of 1e-9 from
        /// ExtensionUtils.
        /// </summary>
        public bool IsEqualTo(Point p) { return VectorTo(p).Length().IsZero(); }
        /// <summary>
        /// Applies the matrix with w = 1, so the translation is included.
        /// </summary>
        public Point TransformBy(Matrix m) { return m.Apply(this); }
    }

    [Serializable] public class Vector
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public double Length() { return Math.Sqrt(X * X + Y * Y + Z * Z); }
        public double DotProduct(Vector v) { return X * v.X + Y * v.Y + Z * v.Z; }
        /// <summary>
        /// The standard right-handed cross product. For example, (1,0,0) × (0,1,0) = (0,0,1).
        /// </summary>
        public Vector CrossProduct(Vector v) { return new Vector { X = Y * v.Z - Z * v.Y, Y = Z * v.X - X * v.Z, Z = X * v.Y - Y * v.X }; }
        public Vector ScaleBy(double s) { return new Vector { X = X * s, Y = Y * s, Z = Z * s }; }
        /// <summary>
        /// A zero-length vector is returned as a new copy of itself, not divided by zero, so the
        /// result is not always unit length.
        /// </summary>
        public Vector Normalize() { double l = Length(); return l.IsZero() ? ScaleBy(1) : ScaleBy(1 / l); }
        /// <summary>
        /// Antiparallel vectors also count, since their cross product is zero too. A zero v gives
        /// false. A zero this with a nonzero v gives true, because the cross product is then zero.
        /// The tolerance is absolute, so longer vectors make the test stricter.
        /// </summary>
        public bool IsParallelTo(Vector v) { return CrossProduct(v).Length().IsZero() && !v.Length().IsZero(); }
        public bool IsEqualTo(Vector v) { return new Vector { X = v.X - X, Y = v.Y - Y, Z = v.Z - Z }.Length().IsZero(); }
        /// <summary>
        /// Applies the matrix with w = 0, so the translation is ignored and only the rotation
        /// columns act.
        /// </summary>
        public Vector TransformBy(Matrix m) { return m.Apply(this); }
    }

    /// <summary>A 4x4 transform (rotation columns and translation); new Matrix() is the identity.</summary>
    [Serializable] public class Matrix
    {
        /// <summary>
        /// The initializer runs on each construction, so every Matrix gets its own identity array.
        /// Cells is indexed [row, column].
        /// </summary>
        public double[,] Cells { get; set; } = { { 1, 0, 0, 0 }, { 0, 1, 0, 0 }, { 0, 0, 1, 0 }, { 0, 0, 0, 1 } };

        /// <summary>
        /// Writes the x, y and z axes into columns 0 to 2 and the origin into column 3 for rows 0
        /// to 2. Row 3 is left as it was. The matrix is changed in place and returned for chaining.
        /// </summary>
        public Matrix SetCoordinateSystem(Point origin, Vector x, Vector y, Vector z)
        {
            double[][] cols = { new[] { x.X, x.Y, x.Z }, new[] { y.X, y.Y, y.Z }, new[] { z.X, z.Y, z.Z }, new[] { origin.X, origin.Y, origin.Z } };
            for (int c = 0; c < 4; c++) for (int r = 0; r < 3; r++) Cells[r, c] = cols[c][r];
            return this;
        }

        /// <summary>
        /// The reverse of SetCoordinateSystem: column 3 becomes the origin and columns 0 to 2
        /// become the axes.
        /// </summary>
        public void GetCoordinateSystem(out Point origin, out Vector x, out Vector y, out Vector z)
        {
            origin = new Point { X = Cells[0, 3], Y = Cells[1, 3], Z = Cells[2, 3] };
            x = Column(0); y = Column(1); z = Column(2);
        }

        Vector Column(int c) { return new Vector { X = Cells[0, c], Y = Cells[1, c], Z = Cells[2, c] }; }

        public Vector Translation
        {
            get { return Column(3); }
            set { Cells[0, 3] = value.X; Cells[1, 3] = value.Y; Cells[2, 3] = value.Z; }
        }

        /// <summary>Inverts a rigid transform (orthonormal rotation) in place.</summary>
        public Matrix Inverse()
        {
            // Transposes the 3x3 rotation. That transpose is the inverse only while the rotation
            // is orthonormal.
            var r = new double[3, 3];
            for (int i = 0; i < 3; i++) for (int j = 0; j < 3; j++) r[i, j] = Cells[j, i];
            var t = new double[3];
            // New translation = -(Rᵀ·t). For example, with a 90° turn about Z (x column (0,1,0), y
            // column (-1,0,0)) and t = (1,0,0), this gives (0,1,0), so the point (1,0,0) maps back
            // to the origin.
            for (int i = 0; i < 3; i++) t[i] = -(r[i, 0] * Cells[0, 3] + r[i, 1] * Cells[1, 3] + r[i, 2] * Cells[2, 3]);
            // Overwrites the top three rows in place and leaves row 3 alone.
            for (int i = 0; i < 3; i++) { for (int j = 0; j < 3; j++) Cells[i, j] = r[i, j]; Cells[i, 3] = t[i]; }
            return this;
        }

        /// <summary>This = this * m.</summary>
        public Matrix PostMultiplyBy(Matrix m)
        {
            var p = new double[4, 4];
            // A full 4x4 product built in a new array. Because the old Cells stay intact until the
            // end, passing this as m also works. Applied to a point, the result applies m first
            // and then the old this.
            for (int i = 0; i < 4; i++) for (int j = 0; j < 4; j++) for (int k = 0; k < 4; k++) p[i, j] += Cells[i, k] * m.Cells[k, j];
            // Replaces the array reference rather than copying into it, so anything still holding
            // the old Cells array no longer sees this matrix.
            Cells = p;
            return this;
        }

        public Point Apply(Point p) { return new Point { X = Row(0, p.X, p.Y, p.Z, 1), Y = Row(1, p.X, p.Y, p.Z, 1), Z = Row(2, p.X, p.Y, p.Z, 1) }; }
        public Vector Apply(Vector v) { return new Vector { X = Row(0, v.X, v.Y, v.Z, 0), Y = Row(1, v.X, v.Y, v.Z, 0), Z = Row(2, v.X, v.Y, v.Z, 0) }; }
        /// <summary>
        /// Dot product of one row with (x, y, z, w). Only rows 0 to 2 are used, so no projective
        /// divide happens.
        /// </summary>
        double Row(int r, double x, double y, double z, double w) { return Cells[r, 0] * x + Cells[r, 1] * y + Cells[r, 2] * z + Cells[r, 3] * w; }
    }

    [Serializable] public class Plane
    {
        public Vector Normal { get; set; }
        public Point RootPoint { get; set; }
    }

    public static class ExtensionUtils
    {
        /// <summary>
        /// Absolute, not relative: IsZero(5e-10) is true whatever scale the surrounding values
        /// have.
        /// </summary>
        public const double Tolerance = 1e-9;
        public static bool IsZero(this double value) { return Math.Abs(value) < Tolerance; }
        /// <summary>
        /// True when the difference is under 1e-9. For example, 1.0 and 1.0 + 5e-10 compare equal.
        /// </summary>
        public static bool IsAlmostEqualTo(this double value, double other) { return (value - other).IsZero(); }
    }

    [Serializable] public abstract class Geometry
    {
        public enum GeometryType { Line, Arc, Circle, Cylinder, Cone }
        /// <summary>
        /// Lets readers branch on the kind of geometry without type tests.
        /// </summary>
        public abstract GeometryType Type { get; }
    }

    [Serializable] public class Line : Geometry
    {
        public override GeometryType Type { get { return GeometryType.Line; } }
        public Point StartPoint { get; set; }
        public Point EndPoint { get; set; }
        /// <summary>
        /// TransformBy is a per-class method, not an override, so it is reachable only through a
        /// Line, Arc or Circle reference. Both endpoints go through the point form of Apply.
        /// </summary>
        public Geometry TransformBy(Matrix m) { return new Line { StartPoint = m.Apply(StartPoint), EndPoint = m.Apply(EndPoint) }; }
    }

    [Serializable] public class Arc : Geometry
    {
        public override GeometryType Type { get { return GeometryType.Arc; } }
        public Point StartPoint { get; set; }
        public Point EndPoint { get; set; }
        public Point PointOnCurve { get; set; }
        /// <summary>
        /// The arc is kept as three points, so transforming each point carries the arc along.
        /// </summary>
        public Geometry TransformBy(Matrix m) { return new Arc { StartPoint = m.Apply(StartPoint), EndPoint = m.Apply(EndPoint), PointOnCurve = m.Apply(PointOnCurve) }; }
    }

    [Serializable] public class Circle : Geometry
    {
        public override GeometryType Type { get { return GeometryType.Circle; } }
        public Point Center { get; set; }
        public Vector Normal { get; set; }
        public double Radius { get; set; }
        /// <summary>
        /// The centre moves as a point, while the normal is transformed as a vector so it ignores
        /// translation. The radius is copied unchanged.
        /// </summary>
        public Geometry TransformBy(Matrix m) { return new Circle { Center = m.Apply(Center), Normal = m.Apply(Normal), Radius = Radius }; }
    }

    [Serializable] public class Cylinder : Geometry
    {
        public override GeometryType Type { get { return GeometryType.Cylinder; } }
        public double Radius { get; set; }
        public Vector Axis { get; set; }
        public Point Origin { get; set; }
    }

    /// <summary>
    /// Because Cone derives from Cylinder, a check like "is Cylinder" also matches cones. Type
    /// tells them apart.
    /// </summary>
    [Serializable] public class Cone : Cylinder
    {
        public override GeometryType Type { get { return GeometryType.Cone; } }
        public double HalfAngle { get; set; }
    }

    // Faces and planar entities
    public interface IFace
    {
        /// <summary>
        /// Satisfied by Element.Id in both PlanarFace and CurvedFace, so the face id is the element
        /// id.
        /// </summary>
        uint Id { get; }
        uint SurfaceBodyId { get; }
        IEnumerable<EdgeLoop> OuterLoopGenerations { get; }
    }

    [Serializable] public class EdgeLoop : Element
    {
        public List<Geometry> Edges { get; set; } = new List<Geometry>();
    }

    [Serializable] public class PlanarEntity : Element
    {
        public Plane Plane { get; set; }
        /// <summary>
        /// Id of the reference plane this entity lines up with; 0 (InvalidId) when none was set.
        /// </summary>
        public uint AlignedRefPlaneId { get; set; }
    }

    [Serializable] public class PlanarFace : PlanarEntity, IFace
    {
        public uint SurfaceBodyId { get; set; }
        public uint CreatedByFeatureId { get; set; }
        public List<EdgeLoop> OuterLoopGenerations { get; set; } = new List<EdgeLoop>();
        /// <summary>
        /// The explicit implementation exposes the concrete list as a read-only sequence to IFace
        /// users.
        /// </summary>
        IEnumerable<EdgeLoop> IFace.OuterLoopGenerations { get { return OuterLoopGenerations; } }
    }

    /// <summary>
    /// T fixes the kind of surface: Cylinder and Cone for the typed faces, and plain Geometry for
    /// generic and revolved faces.
    /// </summary>
    [Serializable] public class CurvedFace<T> : Element, IFace where T : Geometry
    {
        public uint SurfaceBodyId { get; set; }
        public T Geometry { get; set; }
        public List<EdgeLoop> OuterLoopGenerations { get; set; } = new List<EdgeLoop>();
        IEnumerable<EdgeLoop> IFace.OuterLoopGenerations { get { return OuterLoopGenerations; } }
    }

    [Serializable] public class CylindricalFace : CurvedFace<Cylinder> { }
    [Serializable] public class ConicalFace : CurvedFace<Cone> { }
    [Serializable] public class GenericFace : CurvedFace<Geometry> { }
    [Serializable] public class RevolvedFace : CurvedFace<Geometry>
    {
        /// <summary>
        /// For a revolved face, the curve that is swept around, stored beside the inherited
        /// Geometry.
        /// </summary>
        public Geometry Curve { get; set; }
    }

    [Serializable] public class ReferencePlane : PlanarEntity
    {
        [Serializable] public class ReferencePlaneDefinition
        {
            public enum DefinitionType { Fixed, DrivenBy }
            /// <summary>
            /// The base class reports Fixed. Only DrivenByDefinition changes this, so the default
            /// Definition is a fixed plane.
            /// </summary>
            public virtual DefinitionType Type { get { return DefinitionType.Fixed; } }
        }

        [Serializable] public class DrivenByDefinition : ReferencePlaneDefinition
        {
            public override DefinitionType Type { get { return DefinitionType.DrivenBy; } }
            /// <summary>
            /// The plane that drives this one and the parameter that drives it, both given as ids.
            /// </summary>
            public uint DrivenByRefPlaneId { get; set; }
            public uint DrivenParameterId { get; set; }
        }

        public ReferencePlaneDefinition Definition { get; set; } = new ReferencePlaneDefinition();
    }

    // Sketches and profiles
    [Serializable] public class Sketch : Element
    {
        public uint SketchPlaneId { get; set; }
        public Plane Plane { get; set; }
        public List<SketchEntity> ReferenceEntities { get; set; } = new List<SketchEntity>();
    }

    [Serializable] public class VirtualSketch : Element
    {
        public Plane SketchPlane { get; set; }
        /// <summary>
        /// A single 3D sketch entity paired with a plane.
        /// </summary>
        public SketchEntity SketchEntity3D { get; set; }
    }

    [Serializable] public class SketchEntity : Element
    {
        public Geometry Geometry { get; set; }
        /// <summary>
        /// Id of the sketch that owns this entity.
        /// </summary>
        public uint ParentSketchId { get; set; }
    }

    [Serializable] public class SketchLine : SketchEntity
    {
        public Point StartPoint { get; set; }
        public Point EndPoint { get; set; }
    }

    [Serializable] public class Profile
    {
        /// <summary>
        /// One profile may hold several paths, each an ordered list of entities.
        /// </summary>
        public List<List<ProfileEntity>> ProfilePaths { get; set; } = new List<List<ProfileEntity>>();
    }

    [Serializable] public class ProfileEntity
    {
        public Geometry Geometry { get; set; }
        /// <summary>
        /// Id of the sketch entity this profile edge comes from; 0 (InvalidId) when none was set.
        /// </summary>
        public uint ReferencedSketchEntityId { get; set; }
    }

    /// <summary>
    /// Adds no members; the separate type only marks entities used as a sweep path.
    /// </summary>
    [Serializable] public class PathEntity : ProfileEntity { }

    [Serializable] public class ProfileAndSketch
    {
        public uint SketchId { get; set; }
        public List<Profile> Profiles { get; set; } = new List<Profile>();
    }
}
