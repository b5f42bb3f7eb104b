// Stand-in for the BIM host's API: the family item factory (forms, sketch planes, reference planes,
// curves, dimensions, connectors) and the solids built from a form's profile.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;

namespace Autodesk.Revit.Creation
{
    public class FamilyItemFactory
    {
        readonly DB.Document doc;
        internal FamilyItemFactory(DB.Document doc) { this.doc = doc; }

        static List<List<Curve>> Loops(CurveArrArray profile) { return profile.Select(loop => loop.ToList()).ToList(); }
        static CurveArrArray Profile(IEnumerable<IEnumerable<Curve>> loops)
        {
            var result = new CurveArrArray();
            foreach (var loop in loops) { var a = new CurveArray(); foreach (Curve c in loop) a.Append(c); result.Append(a); }
            return result;
        }
        static List<Curve> Curves(ReferenceArray references) { return references.Select(r => r.Target as Curve ?? (r.Target as CurveElement)?.GeometryCurve ?? (r.Target as Edge)?.AsCurve()).Where(c => c != null).ToList(); }

        /// <summary>A sketch whose profile curves are sketch lines that can be referenced.</summary>
        Sketch NewSketch(CurveArrArray profile, SketchPlane sketchPlane)
        {
            var sketch = doc.Add(new Sketch { Profile = profile, SketchPlane = sketchPlane });
            foreach (Curve c in profile.SelectMany(l => l)) c.Reference = new Reference(doc.Add(new ModelCurve { GeometryCurve = c, SketchPlane = sketchPlane, Name = "Sketch " + sketch.Id }));
            return sketch;
        }

        T Form<T>(T form, bool isSolid) where T : CombinableElement { form.IsSolid = isSolid; return doc.Add(form); }

        public DB.Extrusion NewExtrusion(bool isSolid, CurveArrArray profile, SketchPlane sketchPlane, double end)
        {
            var sketch = NewSketch(profile, sketchPlane);
            var e = Form(new DB.Extrusion { Sketch = sketch, StartOffset = 0, EndOffset = end }, isSolid);
            e.solid = Shapes.Extrusion(Loops(profile), sketchPlane.GetPlane().Normal * 0, sketchPlane.GetPlane().Normal * end, e);
            return e;
        }

        /// <summary>Moves the extrusion's ends (the host's start/end offset parameters).</summary>
        public void SetExtrusionOffsets(DB.Extrusion e, double start, double end)
        {
            XYZ n = e.Sketch.SketchPlane.GetPlane().Normal;
            e.StartOffset = start; e.EndOffset = end;
            e.solid = Shapes.Extrusion(Loops(e.Sketch.Profile), n * start, n * end, e);
        }

        public DB.Revolution NewRevolution(bool isSolid, CurveArrArray profile, SketchPlane sketchPlane, Line axis, double startAngle, double endAngle)
        {
            var sketch = NewSketch(profile, sketchPlane);
            var axisCurve = doc.Add(new ModelCurve { GeometryCurve = axis, SketchPlane = sketchPlane });
            axisCurve.ChangeToReferenceLine();
            var r = Form(new DB.Revolution { Sketch = sketch, Axis = axisCurve }, isSolid);
            // In this stub the solid gets one revolved face per profile curve and, short of a full
            // turn, two caps that both lie on the profile's plane, so the angles only decide
            // whether caps exist; Revit builds the revolved geometry between the start and end
            // angles.
            r.solid = Shapes.Revolution(Loops(profile), axis, startAngle, endAngle, r);
            return r;
        }

        /// <summary>
        /// profileLocationCurveIndex and profileLocation are ignored here, whereas Revit uses them
        /// to choose where on the path the profile sits.
        /// </summary>
        public DB.Sweep NewSweep(bool isSolid, ReferenceArray path, SweepProfile profile, int profileLocationCurveIndex, ProfilePlaneLocation profileLocation)
        {
            var pathCurves = Curves(path);
            var p3d = doc.Add(new Path3d { AllCurveLoops = Profile(new[] { pathCurves }) });
            var s = Form(new DB.Sweep { ProfileSketch = NewSketch(profile.Curves, null), Path3d = p3d }, isSolid);
            // The stub's solid has only two caps, the end cap being the profile moved without
            // turning by the vector from the path's start point to its end point; Revit's sweep
            // follows the path and has side faces.
            s.solid = Shapes.Sweep(Loops(profile.Curves), pathCurves, s);
            return s;
        }

        public Form NewExtrusionForm(bool isSolid, ReferenceArray profile, XYZ direction)
        {
            var f = Form(new Form(), isSolid);
            f.solid = Shapes.Extrusion(new List<List<Curve>> { Curves(profile) }, XYZ.Zero, direction, f);
            return f;
        }

        public Form NewSweptBlendForm(bool isSolid, ReferenceArray path, ReferenceArrayArray profiles)
        {
            var f = Form(new Form(), isSolid);
            // All profiles' curves go into one start cap, which is then moved to the path's end,
            // so nothing is blended between profiles here, unlike Revit.
            f.solid = Shapes.Sweep(profiles.Select(Curves).ToList(), Curves(path), f);
            return f;
        }

        public Form NewLoftForm(bool isSolid, ReferenceArrayArray profiles)
        {
            var f = Form(new Form(), isSolid);
            // Only the first and last sections become caps, with no faces between them, whereas
            // Revit's loft builds surfaces through every section.
            f.solid = Shapes.Loft(profiles.Select(Curves).ToList(), f);
            return f;
        }

        public GeometryCombination CombineElements(CombinableElementArray members)
        {
            if (members.Size < 1) throw new Exceptions.ArgumentException("No elements to combine.");
            var c = doc.Add(new GeometryCombination { AllMembers = members });
            // Members' faces are only appended, so overlapping members keep their inner faces and
            // nothing is joined; Revit combines the members' geometry.
            foreach (var m in members) foreach (Face f in m.solid.Faces) c.solid.Faces.Append(f);
            return c;
        }

        public ModelCurve NewModelCurve(Curve curve, SketchPlane sketchPlane)
        {
            Plane p = sketchPlane.GetPlane();
            if (new[] { curve.GetEndPoint(0), curve.GetEndPoint(1) }.Any(q => Math.Abs((q - p.Origin).DotProduct(p.Normal)) > 1e-6))
                throw new Exceptions.ArgumentException("The curve is not in the sketch plane.");
            var m = doc.Add(new ModelCurve { GeometryCurve = curve, SketchPlane = sketchPlane });
            curve.Reference = new Reference(m);
            return m;
        }

        public ReferencePlane NewReferencePlane(XYZ bubbleEnd, XYZ freeEnd, XYZ cutVec, View view)
        {
            XYZ normal = (freeEnd - bubbleEnd).CrossProduct(cutVec);
            if (normal.IsZeroLength()) throw new Exceptions.ArgumentException("The cut vector is parallel to the plane's line.");
            return doc.Add(new ReferencePlane { BubbleEnd = bubbleEnd, FreeEnd = freeEnd, Normal = normal.Normalize() });
        }

        public ReferencePlane NewReferencePlane2(XYZ bubbleEnd, XYZ freeEnd, XYZ thirdPnt, View view)
        {
            return NewReferencePlane(bubbleEnd, freeEnd, thirdPnt - bubbleEnd, view);
        }

        public ReferencePoint NewReferencePoint(XYZ position) { return doc.Add(new ReferencePoint { Position = position }); }

        public Dimension NewDimension(View view, Line line, ReferenceArray references)
        {
            // The line argument is ignored in this stub, whereas Revit places the dimension along
            // it.
            if (references.Size < 2) throw new Exceptions.ArgumentException("A dimension needs two references.");
            return doc.Add(new Dimension { View = view, References = references });
        }

        public Dimension NewAlignment(View view, Reference reference1, Reference reference2)
        {
            var refs = new ReferenceArray(); refs.Append(reference1); refs.Append(reference2);
            return doc.Add(new Dimension { Name = "Alignment", View = view, References = refs, IsLocked = true });
        }

        /// <summary>A connector on a planar face, centred on a circular edge or on the face's outer loop.</summary>
        public ConnectorElement NewConnector(string domain, ConnectorProfileType shape, Reference planarFace, Edge edge)
        {
            var face = planarFace.Target as PlanarFace;
            if (face == null) throw new Exceptions.ArgumentException("The reference is no planar face.");
            var arc = edge?.AsCurve() as Arc;
            XYZ origin = arc != null ? arc.Center : Shapes.Centroid(face.EdgeLoops.First().SelectMany(e => new[] { e.AsCurve().GetEndPoint(0), e.AsCurve().Evaluate(0.5, true) }));
            XYZ z = face.FaceNormal, x = (edge != null ? (edge.AsCurve().GetEndPoint(1) - edge.AsCurve().GetEndPoint(0)) : XYZ.Zero);
            if (x.IsZeroLength() || x.CrossProduct(z).IsZeroLength()) x = (Math.Abs(z.Z) < 0.9 ? XYZ.BasisZ : XYZ.BasisX).CrossProduct(z);
            x = (x - z * x.DotProduct(z)).Normalize();
            var cs = new Transform { Origin = origin, BasisX = x, BasisY = z.CrossProduct(x), BasisZ = z };
            return doc.Add(new ConnectorElement { Domain = domain, Shape = shape, FaceReference = planarFace, CoordinateSystem = cs });
        }
    }
}

namespace Autodesk.Revit.DB
{
    /// <summary>Builds the faces and edges of the stand-in's solids from a form's profile.</summary>
    internal static class Shapes
    {
        internal static XYZ Centroid(IEnumerable<XYZ> points)
        {
            var list = points.ToList();
            return list.Aggregate(XYZ.Zero, (a, p) => a + p) * (1.0 / Math.Max(1, list.Count));
        }

        static Edge NewEdge(Curve c, Element owner) { var e = new Edge(c); e.Reference = new Reference(owner, e); return e; }

        static void AddFace(Solid solid, Face face, IEnumerable<Curve> loop, Element owner)
        {
            face.Reference = new Reference(owner, face);
            var edges = new EdgeArray();
            foreach (Curve c in loop) { var e = NewEdge(c, owner); edges.Append(e); solid.Edges.Append(e); }
            face.EdgeLoops.Append(edges);
            solid.Faces.Append(face);
        }

        static PlanarFace Planar(XYZ normal, XYZ origin) { return new PlanarFace { FaceNormal = normal.Normalize(), Origin = origin }; }

        static XYZ LoopNormal(List<Curve> loop)
        {
            var pts = loop.SelectMany(c => c is Arc ? new[] { c.GetEndPoint(0), ((Arc)c).Center + (((Arc)c).Normal) * 0 } : new[] { c.GetEndPoint(0) }).ToList();
            var arcs = loop.OfType<Arc>().ToList();
            if (loop.Count == 1 && arcs.Count == 1) return arcs[0].Normal;
            XYZ n = XYZ.Zero, c0 = Centroid(pts);
            for (int i = 0; i < pts.Count; i++) n = n + (pts[i] - c0).CrossProduct(pts[(i + 1) % pts.Count] - c0);
            return n.Normalize();
        }

        /// <summary>An extrusion of the loops from offset 'from' to offset 'to': two planar caps and a side face a curve.</summary>
        internal static Solid Extrusion(List<List<Curve>> loops, XYZ from, XYZ to, Element owner)
        {
            var solid = new Solid();
            if (loops.Count == 0 || loops[0].Count == 0) return solid;
            XYZ dir = to - from, n = dir.IsZeroLength() ? LoopNormal(loops[0]) : dir.Normalize();
            XYZ center = Centroid(loops[0].Select(c => c.GetEndPoint(0)));
            var bottom = loops.SelectMany(l => l).Select(c => c.CreateTransformed(Transform.CreateTranslation(from))).ToList();
            var top = loops.SelectMany(l => l).Select(c => c.CreateTransformed(Transform.CreateTranslation(to))).ToList();
            AddFace(solid, Planar(n.Negate(), center + from), bottom, owner);
            AddFace(solid, Planar(n, center + to), top, owner);
            foreach (Curve c in loops.SelectMany(l => l))
            {
                XYZ p0 = c.GetEndPoint(0) + from, p1 = c.GetEndPoint(1) + from;
                var arc = c as Arc;
                var sides = new List<Curve> { c.CreateTransformed(Transform.CreateTranslation(from)), Line.CreateBound(p1, p1 + dir), c.CreateTransformed(Transform.CreateTranslation(to)), Line.CreateBound(p0 + dir, p0) };
                if (p0.IsAlmostEqualTo(p1)) sides.RemoveAll(s => s is Line);
                if (arc != null)
                    AddFace(solid, new CylindricalFace { Axis = n, Origin = arc.Center + from, radius = arc.Radius }, sides, owner);
                else
                {
                    XYZ outward = (p1 - p0).CrossProduct(n).Normalize();
                    if (outward.DotProduct(p0 - center) < 0) outward = outward.Negate();
                    AddFace(solid, Planar(outward, p0), sides, owner);
                }
            }
            return solid;
        }

        /// <summary>A revolution: a revolved face a profile curve, planar caps where the angle is not a full turn.</summary>
        internal static Solid Revolution(List<List<Curve>> loops, Line axis, double startAngle, double endAngle, Element owner)
        {
            var solid = new Solid();
            foreach (Curve c in loops.SelectMany(l => l))
                AddFace(solid, new RevolvedFace { Curve = c, Axis = axis.Direction, Origin = axis.Origin }, new[] { c }, owner);
            if (Math.Abs(endAngle - startAngle) < 2 * Math.PI - 1e-9 && loops.Count > 0)
            {
                XYZ n = LoopNormal(loops[0]);
                AddFace(solid, Planar(n, Centroid(loops[0].Select(c => c.GetEndPoint(0)))), loops[0], owner);
                AddFace(solid, Planar(n.Negate(), Centroid(loops[0].Select(c => c.GetEndPoint(0)))), loops[0], owner);
            }
            return solid;
        }

        /// <summary>A sweep: the profile as the start cap, the profile carried to the path's end as the end cap.</summary>
        internal static Solid Sweep(List<List<Curve>> profile, List<Curve> path, Element owner)
        {
            var solid = new Solid();
            if (profile.Count == 0 || path.Count == 0) return solid;
            XYZ move = path.Last().GetEndPoint(1) - path.First().GetEndPoint(0);
            var start = profile.SelectMany(l => l).ToList();
            XYZ n = LoopNormal(profile[0]);
            AddFace(solid, Planar(n, Centroid(start.Select(c => c.GetEndPoint(0)))), start, owner);
            var end = start.Select(c => c.CreateTransformed(Transform.CreateTranslation(move))).ToList();
            AddFace(solid, Planar(n, Centroid(end.Select(c => c.GetEndPoint(0)))), end, owner);
            return solid;
        }

        /// <summary>A loft: its first and last sections as planar caps.</summary>
        internal static Solid Loft(List<List<Curve>> sections, Element owner)
        {
            var solid = new Solid();
            foreach (var s in new[] { sections.FirstOrDefault(), sections.LastOrDefault() }.Where(s => s != null && s.Count > 0))
                AddFace(solid, Planar(LoopNormal(s), Centroid(s.Select(c => c.GetEndPoint(0)))), s, owner);
            return solid;
        }

        /// <summary>The solid moved by the transform, for a copy or a rotated element.</summary>
        internal static Solid Transformed(Solid source, Transform t, Element owner)
        {
            var solid = new Solid();
            foreach (Face f in source.Faces)
            {
                var loop = f.EdgeLoops.SelectMany(l => l).Select(e => e.AsCurve().CreateTransformed(t)).ToList();
                Face copy;
                var pf = f as PlanarFace; var cf = f as CylindricalFace; var rf = f as RevolvedFace;
                if (pf != null) copy = Planar(t.OfVector(pf.FaceNormal), t.OfPoint(pf.Origin));
                else if (cf != null) copy = new CylindricalFace { Axis = t.OfVector(cf.Axis), Origin = t.OfPoint(cf.Origin), radius = cf.radius };
                else copy = new RevolvedFace { Curve = rf.Curve.CreateTransformed(t), Axis = t.OfVector(rf.Axis), Origin = t.OfPoint(rf.Origin) };
                AddFace(solid, copy, loop, owner);
            }
            return solid;
        }
    }
}
