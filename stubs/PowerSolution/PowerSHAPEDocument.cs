// Stand-in for a PowerSHAPE model document (the application's ActiveDocument): its entities, the
// selection and created lists, the levels shown, the nesting sheets, and the document calls parts 007, 009 and 010 make
// (workplanes, object ids, nearest point, minimum distance, composite-curve point data). Distances
// and nearest points are taken on each entity's polyline through its key points.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace PowerSolutionStandIn
{
    public class PowerSHAPEDocument
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        public string Name;
        public readonly List<PSEntity> Entities = new List<PSEntity>();
        public List<PSEntity> Selection = new List<PSEntity>();
        public List<PSEntity> Created = new List<PSEntity>();
        public readonly List<PSSheet> Sheets = new List<PSSheet>();
        public HashSet<int> LevelsShown = AllLevels();
        internal static HashSet<int> AllLevels() => new HashSet<int>(Enumerable.Range(0, 1000));

        public PowerSHAPEDocument(string name) { Name = name; }

        internal PSEntity Add(int kind, string name, PSEntity copyOf = null)
        {
            var e = copyOf ?? new PSEntity();
            e.Kind = kind;
            e.Id = Entities.Where(x => x.Kind == kind).Select(x => x.Id).DefaultIfEmpty(0).Max() + 1;
            e.Name = name ?? e.Id.ToString(Inv);
            Entities.Add(e);
            return e;
        }

        internal void Select(IEnumerable<PSEntity> entities) => Selection.AddRange(entities.Where(e => !Selection.Contains(e)).ToList());

        /// <summary>
        /// Empty body: calling it leaves the document unchanged, whereas PowerSHAPE cancels the
        /// command in progress.
        /// </summary>
        public void AbortCommand() { }

        // Part 009's calls: units, undo markers, display, and entities made from coordinates (in mm)
        // or from other entities; a made entity is the created list and the selection.
        internal PowerSHAPEApplication App;
        public string Get_Current_Units() => App.Units;
        /// <summary>
        /// Both arguments are ignored and nothing is recorded, so this stub keeps no undo step
        /// where PowerSHAPE would set one.
        /// </summary>
        public void SetUndoMarker(int kind, string name) { }
        public void RebuildDisplay(int compositeId) { }
        public void DeleteObject(int compositeId) => Entities.RemoveAll(e => e.CompositeId == compositeId);
        public int CreateLine(double x1, double y1, double z1, double x2, double y2, double z2) => Make("LINE", new[] { x1, y1, z1 }, new[] { x2, y2, z2 });
        public int Create2DLine(double x1, double y1, double x2, double y2) => Make("LINE", new[] { x1, y1, 0 }, new[] { x2, y2, 0 });

        // Key points: start, middle of the arc, end.
        public int Create2DArc(double sx, double sy, double cx, double cy, double ex, double ey, int ccw)
        {
            double a0 = Math.Atan2(sy - cy, sx - cx), span = Math.Atan2(ey - cy, ex - cx) - a0, r = Math.Sqrt((sx - cx) * (sx - cx) + (sy - cy) * (sy - cy));
            span = ccw == 1 ? (span <= 0 ? span + 2 * Math.PI : span) : (span >= 0 ? span - 2 * Math.PI : span);
            return Make("ARC", new[] { sx, sy, 0 }, new[] { cx + r * Math.Cos(a0 + span / 2), cy + r * Math.Sin(a0 + span / 2), 0 }, new[] { ex, ey, 0 });
        }

        // The block's corners from the workplane (origin, Z axis, Y axis; X = Y x Z) and its sizes along X, Y, Z.
        public int CreateBlock(object workplane, double length, double width, double thickness)
        {
            var v = ((Array)workplane).Cast<object>().Select(x => Convert.ToDouble(x, Inv)).ToArray();
            double[] z = { v[3], v[4], v[5] }, y = { v[6], v[7], v[8] }, x = { y[1] * z[2] - y[2] * z[1], y[2] * z[0] - y[0] * z[2], y[0] * z[1] - y[1] * z[0] };
            return Make("SOLID", Enumerable.Range(0, 8).Select(c => Enumerable.Range(0, 3).Select(i =>
                v[i] + (c & 1) * length * x[i] + (c >> 1 & 1) * width * y[i] + (c >> 2) * thickness * z[i]).ToArray()).ToArray());
        }

        // The entities' key points joined in the order given.
        public int CreateCompositeCurve(int number, object ids, int closed, int planar)
        {
            var points = ((Array)ids).Cast<object>().Take(number).SelectMany(id => Entities.First(e => e.CompositeId == Convert.ToInt32(id, Inv)).Points).ToList();
            return Make("COMPCURVE", points.Where((p, i) => i == 0 || Geometry.Distance(p, points[i - 1]) > 1e-9).Concat(points.Take(closed)).ToArray());
        }

        int Make(string kind, params double[][] points)
        {
            var e = Add(PowerSHAPEApplication.KindIndex(kind), null);
            foreach (var p in points) e.AddPoint(p);
            Created = new List<PSEntity> { e };
            Selection = new List<PSEntity> { e };
            return e.CompositeId;
        }

        public int CreateWorkplane(object values)
        {
            var v = ((Array)values).Cast<object>().Select(x => Convert.ToDouble(x, Inv)).ToArray();
            var wp = Add(PowerSHAPEApplication.KindIndex("WORKPLANE"), null);
            wp.AddPoint(new[] { v[0], v[1], v[2] });
            wp.Axes = new[] { v[3], v[4], v[5], v[6], v[7], v[8] };
            Created = new List<PSEntity> { wp };
            return wp.CompositeId;
        }

        // No workplane is ever active in this stand-in, so relative is the same as world.
        public int CreateWorkplaneRelative(object values) => CreateWorkplane(values);

        public int GetObjectID(string name, int typeNumber)
        {
            var e = Entities.FirstOrDefault(x => x.TypeNumber == typeNumber && x.Is(name));
            return e == null ? -1 : e.CompositeId;
        }

        public int GetNearestPoint(string name, int a, int b, object point, ref object coordinates)
        {
            var e = Entities.FirstOrDefault(x => x.Is(name));
            if (e == null) return 1;
            var p = ((Array)point).Cast<object>().Select(x => Convert.ToDouble(x, Inv)).ToArray();
            coordinates = e.Segments().Select(s => Geometry.Closest(p, s[0], s[1])).OrderBy(q => Geometry.Distance(p, q)).First();
            return 0;
        }

        public object MinDist(int id1, int id2)
        {
            var a = Entities.FirstOrDefault(x => x.CompositeId == id1);
            var b = Entities.FirstOrDefault(x => x.CompositeId == id2);
            if (a == null || b == null) return new object[] { -1, 0.0 };
            return new object[] { 0, a.Segments().SelectMany(s => b.Segments().Select(t => Geometry.SegmentDistance(s, t))).Min() };
        }

        // Arrays are laid out for 1-based reading: element 0, row 0 and column 0 are unused.
        public object GetCompCurvePointData(string name, int first, int number, int world)
        {
            var c = Entities.FirstOrDefault(x => x.Kind == PowerSHAPEApplication.KindIndex("COMPCURVE") && x.Is(name));
            var r = new object[11];
            r[1] = c == null || first < 1 || first + number - 1 > c.Points.Count ? 1 : 0;
            if ((int)r[1] != 0) return r;
            c.EnsureTangents();
            var pts = new double[number + 1, 4]; var db = new double[number + 1, 4]; var da = new double[number + 1, 4];
            var mb = new double[number + 1]; var ma = new double[number + 1];
            var dbf = new bool[number + 1]; var mbf = new bool[number + 1]; var daf = new bool[number + 1]; var maf = new bool[number + 1];
            for (int i = 1; i <= number; i++)
            {
                var k = c.Tangents[first + i - 2];
                for (int j = 0; j < 3; j++) { pts[i, j + 1] = c.Points[first + i - 2][j]; db[i, j + 1] = k.DirBefore[j]; da[i, j + 1] = k.DirAfter[j]; }
                mb[i] = k.MagBefore; ma[i] = k.MagAfter; dbf[i] = k.DirBeforeFree; mbf[i] = k.MagBeforeFree; daf[i] = k.DirAfterFree; maf[i] = k.MagAfterFree;
            }
            r[2] = pts; r[3] = db; r[4] = mb; r[5] = dbf; r[6] = mbf; r[7] = da; r[8] = ma; r[9] = daf; r[10] = maf;
            return r;
        }

        public int SetCompCurvePointData(string name, int first, int number, int world, object points, object dirBefore, object magBefore,
            object dirBeforeFree, object magBeforeFree, object dirAfter, object magAfter, object dirAfterFree, object magAfterFree)
        {
            var c = Entities.FirstOrDefault(x => x.Kind == PowerSHAPEApplication.KindIndex("COMPCURVE") && x.Is(name));
            if (c == null || first < 1 || first + number - 1 > c.Points.Count) return 1;
            c.EnsureTangents();
            Func<object, int, int, double> at2 = (o, i, j) => Convert.ToDouble(((Array)o).GetValue(i, j), Inv);
            Func<object, int, object> at1 = (o, i) => ((Array)o).GetValue(i);
            for (int i = 1; i <= number; i++)
            {
                int n = first + i - 2;
                c.Points[n] = new[] { at2(points, i, 1), at2(points, i, 2), at2(points, i, 3) };
                c.Tangents[n] = new PSTangent
                {
                    DirBefore = new[] { at2(dirBefore, i, 1), at2(dirBefore, i, 2), at2(dirBefore, i, 3) },
                    DirAfter = new[] { at2(dirAfter, i, 1), at2(dirAfter, i, 2), at2(dirAfter, i, 3) },
                    MagBefore = Convert.ToDouble(at1(magBefore, i), Inv), MagAfter = Convert.ToDouble(at1(magAfter, i), Inv),
                    DirBeforeFree = Convert.ToBoolean(at1(dirBeforeFree, i)), MagBeforeFree = Convert.ToBoolean(at1(magBeforeFree, i)),
                    DirAfterFree = Convert.ToBoolean(at1(dirAfterFree, i)), MagAfterFree = Convert.ToBoolean(at1(magAfterFree, i)),
                };
            }
            return 0;
        }

        internal string NestingInfo()
        {
            var sb = new StringBuilder("Nesting information\r\n");   // 19 characters, then the sheets
            foreach (var s in Sheets)
            {
                double area = s.Width * s.Height, used = s.Parts.Sum(p => p.Value);
                sb.AppendFormat(Inv, "Sheet: {0} Occupied: {1} ({2}%)\r\n", area, used, Math.Round(used / area * 100, 2));
                foreach (var p in s.Parts) sb.AppendFormat(Inv, "Part: {0} area {1}\r\n", p.Key, p.Value);
            }
            return sb.ToString();
        }

        // The commands that rebuild this model.
        internal string Save()
        {
            var sb = new StringBuilder();
            foreach (var e in Entities)
            {
                sb.Append("CREATE ").Append(PowerSHAPEApplication.Kinds[e.Kind, 0]).Append(" '").Append(e.Name).Append("'\r\n");
                foreach (var p in e.Points.Concat(e.Closed ? e.Points.Take(1) : Enumerable.Empty<double[]>()))
                    sb.AppendFormat(Inv, "{0} {1} {2}\r\n", p[0], p[1], p[2]);
                if (e.Text != null) sb.Append("ScrolledText ").Append(e.Text).Append("\r\nACCEPT\r\nTEXT HEIGHT ").Append(e.Height.ToString(Inv)).Append("\r\n");
                else sb.Append("ACCEPT\r\n");
            }
            foreach (var s in Sheets)
            {
                sb.AppendFormat(Inv, "NESTINGEX SHEET {0} {1}\r\n", s.Width, s.Height);
                foreach (var p in s.Parts) sb.Append("NESTINGEX PART '").Append(p.Key).Append("'\r\n");
            }
            return sb.ToString();
        }
    }

    public class PSTangent
    {
        public double[] DirBefore, DirAfter;
        public double MagBefore, MagAfter;
        public bool DirBeforeFree, MagBeforeFree, DirAfterFree, MagAfterFree;
    }

    public class PSEntity
    {
        public int Kind, Id, Level;
        public string Name, Text;
        public double Height = 10;
        public bool Closed, Blank;
        public double[] Axes;
        public List<double[]> Points = new List<double[]>();
        public List<PSTangent> Tangents;   // composite curves; made from the key points when first asked

        public int TypeNumber => int.Parse(PowerSHAPEApplication.Kinds[Kind, 2], CultureInfo.InvariantCulture);
        public int CompositeId => TypeNumber * 20000000 + Id;
        internal bool Is(string name) => string.Equals(Name, name, StringComparison.OrdinalIgnoreCase);

        internal void AddPoint(double[] p)
        {
            if (Points.Count > 1 && Geometry.Distance(p, Points[0]) < 1e-9) Closed = true;
            else if (!Closed) Points.Add(p);
            Tangents = null;
        }

        internal PSEntity Clone()
        {
            var c = (PSEntity)MemberwiseClone();
            c.Points = Points.Select(p => p.ToArray()).ToList();
            c.Tangents = Tangents?.ToList();
            return c;
        }

        internal void Move(double[] by)
        {
            Points = Points.Select(p => new[] { p[0] + by[0], p[1] + by[1], p[2] + by[2] }).ToList();
        }

        // xmin, ymin, zmin, xmax, ymax, zmax; a text spans one square of its height per character.
        internal double[] Range()
        {
            var pts = Points.ToList();
            if (Text != null && pts.Count > 0) pts.Add(new[] { pts[0][0] + Text.Length * Height, pts[0][1] + Height, pts[0][2] });
            if (pts.Count == 0) throw new ArgumentException("Entity " + Name + " has no geometry");
            return Enumerable.Range(0, 6).Select(i => i < 3 ? pts.Min(p => p[i]) : pts.Max(p => p[i - 3])).ToArray();
        }

        internal double Area() =>
            Math.Abs(Points.Select((p, i) => p[0] * Points[(i + 1) % Points.Count][1] - Points[(i + 1) % Points.Count][0] * p[1]).Sum()) / 2;

        internal IEnumerable<double[][]> Segments()
        {
            if (Points.Count == 1) yield return new[] { Points[0], Points[0] };
            for (int i = 0; i + 1 < Points.Count; i++) yield return new[] { Points[i], Points[i + 1] };
            if (Closed) yield return new[] { Points[Points.Count - 1], Points[0] };
        }

        // Straight spans: each key point's tangents point along its spans, with the span lengths as magnitudes.
        internal void EnsureTangents()
        {
            if (Tangents != null) return;
            int n = Points.Count;
            Tangents = new List<PSTangent>();
            for (int i = 0; i < n; i++)
            {
                int prev = i > 0 ? i - 1 : Closed ? n - 1 : -1, next = i < n - 1 ? i + 1 : Closed ? 0 : -1;
                var after = next >= 0 ? Geometry.Sub(Points[next], Points[i]) : prev >= 0 ? Geometry.Sub(Points[i], Points[prev]) : new double[3];
                var before = prev >= 0 ? Geometry.Sub(Points[i], Points[prev]) : after;
                Tangents.Add(new PSTangent
                {
                    DirBefore = Geometry.Unit(before), MagBefore = Geometry.Length(before),
                    DirAfter = Geometry.Unit(after), MagAfter = Geometry.Length(after),
                });
            }
        }
    }

    static class Geometry
    {
        internal static double[] Sub(double[] a, double[] b) => new[] { a[0] - b[0], a[1] - b[1], a[2] - b[2] };
        internal static double Dot(double[] a, double[] b) => a[0] * b[0] + a[1] * b[1] + a[2] * b[2];
        internal static double[] Cross(double[] a, double[] b) => new[] { a[1] * b[2] - a[2] * b[1], a[2] * b[0] - a[0] * b[2], a[0] * b[1] - a[1] * b[0] };
        internal static double Length(double[] a) => Math.Sqrt(Dot(a, a));
        internal static double Distance(double[] a, double[] b) => Length(Sub(a, b));
        internal static double[] Unit(double[] a) { double l = Length(a); return l == 0 ? a : new[] { a[0] / l, a[1] / l, a[2] / l }; }
        static double[] At(double[] a, double[] b, double t) => new[] { a[0] + (b[0] - a[0]) * t, a[1] + (b[1] - a[1]) * t, a[2] + (b[2] - a[2]) * t };

        internal static double[] Closest(double[] p, double[] a, double[] b)
        {
            var ab = Sub(b, a);
            double l2 = Dot(ab, ab);
            return l2 == 0 ? a : At(a, b, Math.Max(0, Math.Min(1, Dot(Sub(p, a), ab) / l2)));
        }

        // Closest approach of two segments: the least of the end points to the other segment, and of
        // the two lines' closest points when both fall inside their segments.
        internal static double SegmentDistance(double[][] s, double[][] t)
        {
            double best = new[] { Distance(s[0], Closest(s[0], t[0], t[1])), Distance(s[1], Closest(s[1], t[0], t[1])),
                                  Distance(t[0], Closest(t[0], s[0], s[1])), Distance(t[1], Closest(t[1], s[0], s[1])) }.Min();
            double[] u = Sub(s[1], s[0]), v = Sub(t[1], t[0]), w = Sub(s[0], t[0]);
            double a = Dot(u, u), b = Dot(u, v), c = Dot(v, v), d = Dot(u, w), e = Dot(v, w), den = a * c - b * b;
            if (den > 1e-12)
            {
                double sc = (b * e - c * d) / den, tc = (a * e - b * d) / den;
                if (sc >= 0 && sc <= 1 && tc >= 0 && tc <= 1) best = Math.Min(best, Distance(At(s[0], s[1], sc), At(t[0], t[1], tc)));
            }
            return best;
        }
    }
}
