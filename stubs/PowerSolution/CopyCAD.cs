// Stand-in for the CopyCAD host's OLE document (ProgId "CopyCAD.Document"), reached late-bound by
// parts 007 and 009 (DoCommand, DoCommandEx, ExecuteEx). It keeps the settings it is told: ADVANCEDOPTS WINDOWS <kind> ON|OFF (INFORMATION,
// WARNING, MESSAGE, ERROR, STATUSDUP), SET <name> <value>, GUI ON|OFF. The command line answers
// PRINT <name> with the value set, and only while STATUSDUP is on. Every command is kept in Commands.
// Models (part 009's mesh and point transfer) are the files they were read from, a DMT file (nodes and
// triangles) or any other as a point cloud ("x y z" lines): GET FILE '<file>' makes the active model
// (named after the file), SAVE MODEL '<name>' DMT|ASCII '<file>' writes its DMT file or its points,
// PRINT ENTITY MODEL lists the models with "*" before the active one, MODEL SELECT "<name>" makes it
// active, MODEL EDIT DELETE "<name>" YES deletes it, INFO APPLY answers the active model's name,
// counts and extents. Surface errors: SURFACE ERROR REFMODEL "<name>", SURFOPTS NOMINALERR <value>,
// then SURFACE ERROR RECALC gives each point of the active model its distance to the nearest
// triangle of that model, positive on the side its normal points to, less the nominal, and
// SAVE ERRORS '<file>' writes them as "Point: <i> <x y z> <error>" lines.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace PowerSolutionStandIn
{
    [ProgId("CopyCAD.Document")]
    public class CopyCADDocument
    {
        public readonly List<string> Commands = new List<string>();
        public readonly Dictionary<string, bool> Windows = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase);
        public readonly Dictionary<string, string> Settings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public bool Gui = true;
        public int Version { get; set; } = 6000;
        public bool Visible { get; set; }
        public int WindowState { get; set; }
        public readonly Dictionary<string, Model> Models = new Dictionary<string, Model>(StringComparer.OrdinalIgnoreCase);
        public string ActiveModel = "", ReferenceModel = "";
        public double NominalError;
        List<string> _errors;
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public class Model
        {
            public byte[] Dmt;
            public readonly List<double[]> Points = new List<double[]>();
            public readonly List<int[]> Triangles = new List<int[]>();
        }

        public void DoCommand(string command) => Run(command);

        public void DoCommandEx(string command, ref string response) => response = Run(command);

        public void ExecuteEx(string command, ref int result, ref string response) => response = Run(command);

        // Product activation: always refused (both answers stay as the caller set them).
        public void CheckPAF(string option, ref int type, ref int number) { }

        string Run(string command)
        {
            Commands.Add(command);
            var w = command.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (w.Length == 0) return "";
            string verb = w[0].ToUpperInvariant();
            Model model;
            if (verb == "ADVANCEDOPTS" && w.Length == 4 && w[1].ToUpperInvariant() == "WINDOWS")
                Windows[w[2]] = w[3].ToUpperInvariant() == "ON";
            else if (verb == "SET" && w.Length >= 3)
                Settings[w[1]] = string.Join(" ", w, 2, w.Length - 2);
            else if (verb == "GET" && w.Length == 3 && w[1].ToUpperInvariant() == "FILE")
                Models[ActiveModel = Path.GetFileNameWithoutExtension(w[2].Trim('\'').Replace('\\', '/'))] = Read(w[2].Trim('\''));
            else if (verb == "SAVE" && w.Length == 5 && Models.TryGetValue(w[2].Trim('\''), out model))
            {
                if (w[3].ToUpperInvariant() == "DMT" && model.Dmt != null) File.WriteAllBytes(w[4].Trim('\''), model.Dmt);
                if (w[3].ToUpperInvariant() == "ASCII") File.WriteAllLines(w[4].Trim('\''), model.Points.Select(p => string.Join(" ", p.Select(c => c.ToString("R", Inv)))));
            }
            else if (verb == "SAVE" && w.Length == 3 && w[1].ToUpperInvariant() == "ERRORS" && _errors != null)
                File.WriteAllLines(w[2].Trim('\''), _errors);
            else if (verb == "MODEL" && w.Length == 3 && w[1].ToUpperInvariant() == "SELECT")
                ActiveModel = Models.Keys.FirstOrDefault(m => string.Equals(m, w[2].Trim('"'), StringComparison.OrdinalIgnoreCase)) ?? ActiveModel;
            else if (verb == "MODEL" && w.Length == 5 && w[2].ToUpperInvariant() == "DELETE")
            {
                Models.Remove(w[3].Trim('"'));
                if (!Models.ContainsKey(ActiveModel)) ActiveModel = "";
            }
            else if (verb == "INFO" && w.Length == 2 && w[1].ToUpperInvariant() == "APPLY")
                return Models.TryGetValue(ActiveModel, out model) ? Info(ActiveModel, model) : "No model is active";
            else if (verb == "SURFACE" && w.Length > 3 && w[2].ToUpperInvariant() == "REFMODEL")
                ReferenceModel = string.Join(" ", w, 3, w.Length - 3).Trim('"');
            else if (verb == "SURFOPTS" && w.Length == 3 && w[1].ToUpperInvariant() == "NOMINALERR")
                NominalError = double.Parse(w[2], Inv);
            else if (verb == "SURFACE" && w.Length == 3 && w[2].ToUpperInvariant() == "RECALC")
                _errors = Errors();
            else if (verb == "PRINT" && w.Length == 3 && w[1].ToUpperInvariant() == "ENTITY" && w[2].ToUpperInvariant() == "MODEL")
                return string.Concat(Models.Keys.Select(m => (m == ActiveModel ? "*" : " ") + " '" + m + "'\r\n"));
            else if (verb == "GUI" && w.Length >= 2)
                Gui = w[1].ToUpperInvariant() == "ON";
            else if (verb == "PRINT" && w.Length == 2)
            {
                bool dup;
                string value;
                if (Windows.TryGetValue("STATUSDUP", out dup) && dup)
                    return Settings.TryGetValue(w[1], out value) ? w[1].ToUpperInvariant() + " = " + value : "Unknown setting " + w[1];
            }
            return "";
        }

        // A point file's "x y z" lines, or a DMT file: header up to its zero byte, version, flags (bit 0: 4-byte values), block count and
        // totals; each block: flags (bit 0: normals follow each node), node and triangle counts, nodes,
        // triangles (16-bit node numbers up to 65536 nodes, else 32-bit), version.
        static Model Read(string file)
        {
            var m = new Model();
            if (!file.EndsWith(".dmt", StringComparison.OrdinalIgnoreCase))
            {
                foreach (var line in File.ReadAllLines(file))
                {
                    var v = line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(x => { double d; return double.TryParse(x, NumberStyles.Float, Inv, out d) ? d : double.NaN; }).ToArray();
                    if (v.Length == 3 && !v.Any(double.IsNaN)) m.Points.Add(v);
                }
                return m;
            }
            m.Dmt = File.ReadAllBytes(file);
            var r = new BinaryReader(new MemoryStream(m.Dmt));
            while (r.ReadByte() != 0) { }
            r.ReadUInt16();
            bool singles = (r.ReadUInt32() & 1) != 0;
            uint blocks = r.ReadUInt32();
            r.ReadBytes(8);
            for (uint b = 0; b < blocks; b++)
            {
                bool normals = (r.ReadUInt32() & 1) != 0;
                int nodes = (int)r.ReadUInt32(), triangles = (int)r.ReadUInt32(), first = m.Points.Count;
                for (int i = 0; i < nodes; i++)
                    m.Points.Add(Enumerable.Range(0, normals ? 6 : 3).Select(j => singles ? r.ReadSingle() : r.ReadDouble()).Take(3).ToArray());
                for (int i = 0; i < triangles; i++)
                    m.Triangles.Add(Enumerable.Range(0, 3).Select(j => first + (nodes <= 65536 ? r.ReadUInt16() : (int)r.ReadUInt32())).ToArray());
                r.ReadUInt16();
            }
            return m;
        }

        // Lines 6 to 8 hold each axis's least, greatest value and length.
        static string Info(string name, Model m)
        {
            var lines = new List<string> { "Information", "Model", "Name: " + name, "Triangles: " + m.Triangles.Count, "Points: " + m.Points.Count };
            for (int i = 0; i < 3 && m.Points.Count > 0; i++)
            {
                double min = m.Points.Min(p => p[i]), max = m.Points.Max(p => p[i]);
                lines.Add(string.Format(Inv, "{0}: {1} {2} {3}", "XYZ"[i], min, max, max - min));
            }
            return string.Join("\r\n", lines) + "\r\n";
        }

        List<string> Errors()
        {
            Model points, reference;
            if (!Models.TryGetValue(ActiveModel, out points) || !Models.TryGetValue(ReferenceModel, out reference) || reference.Triangles.Count == 0) return null;
            var lines = new List<string> { "Errors of " + ActiveModel + " against " + ReferenceModel };
            foreach (var p in points.Points)
            {
                double error = reference.Triangles.Select(t => SignedDistance(p, reference.Points[t[0]], reference.Points[t[1]], reference.Points[t[2]]))
                    .OrderBy(Math.Abs).First() - NominalError;
                lines.Add(string.Format(Inv, "Point: {0} <{1} {2} {3}> {4}", lines.Count, p[0], p[1], p[2], error));
            }
            return lines;
        }

        // From the point to the nearest point of the triangle: inside it the foot on its plane, else on an edge.
        static double SignedDistance(double[] p, double[] a, double[] b, double[] c)
        {
            var n = Geometry.Unit(Geometry.Cross(Geometry.Sub(b, a), Geometry.Sub(c, a)));
            double h = Geometry.Dot(Geometry.Sub(p, a), n);
            var q = new[] { p[0] - h * n[0], p[1] - h * n[1], p[2] - h * n[2] };
            var corners = new[] { a, b, c };
            if (Geometry.Length(n) == 0 || Enumerable.Range(0, 3).Any(i => Geometry.Dot(Geometry.Cross(Geometry.Sub(corners[(i + 1) % 3], corners[i]), Geometry.Sub(q, corners[i])), n) < 0))
                q = Enumerable.Range(0, 3).Select(i => Geometry.Closest(p, corners[i], corners[(i + 1) % 3])).OrderBy(x => Geometry.Distance(p, x)).First();
            return Geometry.Distance(p, q) * (Geometry.Dot(Geometry.Sub(p, q), n) < 0 ? -1 : 1);
        }
    }
}
