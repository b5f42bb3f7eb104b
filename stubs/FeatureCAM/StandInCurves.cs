// Stand-in of the CAM host's document curves, point-list patterns and setups (for program 010):
// curves are polylines through the points and arcs they were built from (an arc is kept as points
// along it), a pattern holds the points taken from curves, and there is one setup.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace FeatureCAM
{
    public class StandInFeatures : StandInCollection<FMFeature>, FMFeatures
    {
        public readonly List<StandInPointListPattern> Patterns = new List<StandInPointListPattern>();
        public FMPointListPattern AddPointListPattern(FMFeature feature)
        {
            var p = new StandInPointListPattern { Feature = feature };
            Patterns.Add(p);
            return p;
        }
    }

    public class StandInPointListPattern : FMPointListPattern
    {
        public FMFeature Feature;
        public List<double[]> Points = new List<double[]>();
        public void AddPointsFromCurve(FMCurve curve) => Points.AddRange(((StandInCurve)curve).Points);

        // Shortest path: from the first point, always on to the nearest point not yet visited.
        public void SortPoints(tagFMPointListSortType sort_type)
        {
            var left = Points.Skip(1).ToList();
            var sorted = Points.Take(1).ToList();
            while (left.Count > 0)
            {
                var last = sorted[sorted.Count - 1];
                var next = left.OrderBy(p => Math.Pow(p[0] - last[0], 2) + Math.Pow(p[1] - last[1], 2) + Math.Pow(p[2] - last[2], 2)).First();
                sorted.Add(next);
                left.Remove(next);
            }
            Points = sorted;
        }
    }

    /// <summary>Enumerates a copy, so that a curve may be deleted while the curves are walked.</summary>
    public class StandInCurves : List<StandInCurve>, FMCurves
    {
        IEnumerator IEnumerable.GetEnumerator() => this.ToList().GetEnumerator();
        public FMCurve AddRevolvedProfile(FMModel model, double tolerance, double merge_tolerance) => throw new NotImplementedException();
    }

    public class StandInCurve : FMCurve
    {
        private readonly StandInCurves owner;
        public readonly List<double[]> Points;
        public StandInCurve(StandInCurves curves, List<double[]> points, bool closed)
        {
            owner = curves;
            Points = points;
            Closed = closed;
            Name = "Curve" + (curves.Count + 1);
            curves.Add(this);
        }

        public bool Closed { get; }
        public string Name { get; set; }
        public void Delete(bool invalidate_toolpaths = true) => owner.Remove(this);
        public void BoundingBox(out double minX, out double minY, out double minZ, out double maxX, out double maxY, out double maxZ,
            tagFMCoordinateSpace coordinate_system = tagFMCoordinateSpace.eCS_World, object specified_ucs_or_setup = null)
        {
            minX = Points.Min(p => p[0]); minY = Points.Min(p => p[1]); minZ = Points.Min(p => p[2]);
            maxX = Points.Max(p => p[0]); maxY = Points.Max(p => p[1]); maxZ = Points.Max(p => p[2]);
        }
        public FMGCurve MakeTempCurve() => throw new NotImplementedException();
    }

    public class StandInCurvePtList : FMCurvePtList
    {
        private readonly StandInCurves curves;
        private readonly List<double[]> points = new List<double[]>();
        public StandInCurvePtList(StandInCurves documentCurves) { curves = documentCurves; }

        public void AddPt(double x, double y, double z) => points.Add(new[] { x, y, z });

        // From the last point to (x, y, z) around the centre, counter-clockwise when ccw, in 64 steps.
        public void AddArc(double x, double y, double z, double center_x, double center_y, double center_z, bool ccw)
        {
            var from = points[points.Count - 1];
            double r = Math.Sqrt(Math.Pow(from[0] - center_x, 2) + Math.Pow(from[1] - center_y, 2));
            double a0 = Math.Atan2(from[1] - center_y, from[0] - center_x), a1 = Math.Atan2(y - center_y, x - center_x);
            double sweep = ccw ? a1 - a0 : a0 - a1;
            while (sweep <= 0) sweep += 2 * Math.PI;
            for (int i = 1; i <= 64; i++)
            {
                double a = a0 + (ccw ? 1 : -1) * sweep * i / 64;
                points.Add(i == 64 ? new[] { x, y, z } : new[] { center_x + r * Math.Cos(a), center_y + r * Math.Sin(a), from[2] + (z - from[2]) * i / 64 });
            }
        }

        public FMCurve AddCurveFromPtList(bool closed) => new StandInCurve(curves, points.ToList(), closed);
    }

    public class StandInSetups : StandInCollection<FMSetup>, FMSetups
    {
        public StandInSetups() { Add(new StandInSetup { Name = "Setup1" }); }
    }

    public partial class StandInSetup : FMSetup
    {
        public int Activations;
        public string Name { get; set; }
        public void GetMachineSimLocation(out double X, out double Y, out double Z) => throw new NotImplementedException();
    }
}

namespace FeatureCAM
{
    /// <summary>A feature known by its name (what 010's patterns read of it).</summary>
    public partial class StandInFeature : FMFeature
    {
        public StandInFeature(string name) { Name = name; }
        public string Name { get; set; }
        public void Delete(bool invalidate_toolpaths = true) => throw new NotImplementedException();
    }
}
