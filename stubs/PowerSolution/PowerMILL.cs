// Stand-in for the PowerMILL host's OLE document (ProgId "PMILL.Document"), reached late-bound by
// parts 007 and 009 (DoCommand, DoCommandEx, ExecuteEx). It keeps the entities it is told to create and answers from them:
//   CREATE <TYPE> ['name']                  new entity (auto-named 1, 2, ...), made active
//   ACTIVATE|DELETE <TYPE> 'name', RENAME <TYPE> 'old' 'new'
//   EDIT <TYPE> 'name' LIMITS x0 y0 z0 x1 y1 z1      extents (EDIT BLOCK LIMITS ... for the block)
//   IMPORT MODEL 'file.stl'                 new model named after an ASCII STL file, its extents from the vertices
//   EDIT <TYPE> 'name' PARAMETER <group> <setting> <value>
//   PRINT ENTITY <TYPE>, PRINT ENTITY PARAMETERS <TYPE> 'name', SIZE <TYPE> 'name', SIZE BLOCK, SIZE MODEL (all models)
//   DIALOGS MESSAGE|ERROR ON|OFF, ECHO ON|OFF, GUI ON|OFF
// Every command is kept in Commands.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace PowerSolutionStandIn
{
    [ProgId("PMILL.Document")]
    public class PowerMILLDocument
    {
        public class Entity
        {
            public string Type, Name;
            public bool Active;
            public double[] Limits;   // xmin, ymin, zmin, xmax, ymax, zmax
            public readonly List<KeyValuePair<string, List<KeyValuePair<string, string>>>> Groups =
                new List<KeyValuePair<string, List<KeyValuePair<string, string>>>>();
        }

        public readonly List<Entity> Entities = new List<Entity>();
        public readonly List<string> Commands = new List<string>();
        public bool MessageDialogs = true, ErrorDialogs = true, Echo = true, Gui = true;
        /// <summary>
        /// A fixed number in this stub, unlike the real host, which reports the version actually
        /// installed.
        /// </summary>
        public int Version { get; set; } = 6000;
        /// <summary>
        /// Setting this only stores the flag in this stub, as no window exists, unlike the real
        /// host, which shows or hides its application window.
        /// </summary>
        public bool Visible { get; set; }
        public int WindowState { get; set; }
        int _named;

        public void DoCommand(string command) => Run(command);

        public void DoCommandEx(string command, ref string response) => response = Run(command);

        public void ExecuteEx(string command, ref int result, ref string response) => response = Run(command);

        // Product activation: always refused (both answers stay as the caller set them).
        public void CheckPAF(string option, ref int type, ref int number) { }

        static string F(double v) => v.ToString("0.######", CultureInfo.InvariantCulture);

        Entity Find(string type, string name) =>
            Entities.FirstOrDefault(e => e.Type == type && string.Equals(e.Name, name, StringComparison.OrdinalIgnoreCase));

        // Splits a command into words; a quoted name stays one word, without its quotes.
        static List<string> Words(string command)
        {
            var words = new List<string>();
            var sb = new StringBuilder();
            char quote = '\0';
            foreach (char c in command + " ")
            {
                if (quote != '\0') { if (c == quote) quote = '\0'; else sb.Append(c); }
                else if (c == '\'' || c == '"') quote = c;
                else if (char.IsWhiteSpace(c)) { if (sb.Length > 0) { words.Add(sb.ToString()); sb.Clear(); } }
                else sb.Append(c);
            }
            return words;
        }

        string Run(string command)
        {
            Commands.Add(command);
            var w = Words(command);
            if (w.Count == 0) return "";
            string verb = w[0].ToUpperInvariant(), type = w.Count > 1 ? w[1].ToUpperInvariant() : "";
            string name = w.Count > 2 ? w[2] : "";
            switch (verb)
            {
                case "CREATE":
                    if (w.Count < 3) name = (++_named).ToString(CultureInfo.InvariantCulture);
                    foreach (var e in Entities.Where(e => e.Type == type)) e.Active = false;
                    Entities.Add(new Entity { Type = type, Name = name, Active = true });
                    return "";
                case "ACTIVATE":
                    var act = Find(type, name);
                    if (act == null) return "Entity not found";
                    foreach (var e in Entities.Where(e => e.Type == type)) e.Active = e == act;
                    return "";
                case "DELETE":
                    Entities.RemoveAll(e => e == Find(type, name));
                    return "";
                case "RENAME":
                    var ren = Find(type, name);
                    if (ren != null && w.Count > 3) ren.Name = w[3];
                    return "";
                case "EDIT":
                    return Edit(w, type);
                case "PRINT":
                    if (type != "ENTITY" || w.Count < 3) return "";
                    if (w[2].ToUpperInvariant() == "PARAMETERS") return Parameters(w.Count > 3 ? w[3].ToUpperInvariant() : "", w.Count > 4 ? w[4] : "");
                    return string.Concat(Entities.Where(e => e.Type == w[2].ToUpperInvariant())
                        .Select(e => (e.Active ? "*" : " ") + " '" + e.Name + "'\r\n"));
                case "SIZE":
                    return Size(type, name);
                case "IMPORT":
                    // This stub reads only ASCII STL, taking its extents from the "vertex" lines,
                    // unlike the real IMPORT MODEL, which also reads binary STL and other model
                    // formats.
                    var pts = System.IO.File.ReadAllLines(name).Select(r => r.Trim().Split(' ')).Where(r => r[0] == "vertex")
                        .Select(r => r.Skip(1).Select(s => double.Parse(s, CultureInfo.InvariantCulture)).ToArray()).ToList();
                    Entities.Add(new Entity { Type = type, Name = System.IO.Path.GetFileNameWithoutExtension(name),
                        Limits = Enumerable.Range(0, 6).Select(i => i < 3 ? pts.Min(p => p[i]) : pts.Max(p => p[i - 3])).ToArray() });
                    return "";
                case "DIALOGS":
                    bool on = w.Count > 2 && w[2].ToUpperInvariant() == "ON";
                    if (type == "MESSAGE") MessageDialogs = on;
                    if (type == "ERROR") ErrorDialogs = on;
                    return "";
                case "ECHO":
                    Echo = type == "ON";
                    return "";
                case "GUI":
                    Gui = type == "ON";
                    return "";
            }
            return "";
        }

        string Edit(List<string> w, string type)
        {
            bool block = type == "BLOCK";
            if (block && Find("BLOCK", "") == null) Entities.Add(new Entity { Type = "BLOCK", Name = "" });
            var e = Find(type, block ? "" : (w.Count > 2 ? w[2] : ""));
            int at = block ? 2 : 3;
            if (e == null || w.Count <= at) return "Entity not found";
            switch (w[at].ToUpperInvariant())
            {
                case "LIMITS":
                    e.Limits = w.Skip(at + 1).Take(6).Select(s => double.Parse(s, CultureInfo.InvariantCulture)).ToArray();
                    break;
                case "PARAMETER":
                    if (w.Count < at + 4) return "";
                    var g = e.Groups.FirstOrDefault(x => string.Equals(x.Key, w[at + 1], StringComparison.OrdinalIgnoreCase));
                    if (g.Value == null) e.Groups.Add(g = new KeyValuePair<string, List<KeyValuePair<string, string>>>(w[at + 1], new List<KeyValuePair<string, string>>()));
                    g.Value.RemoveAll(s => string.Equals(s.Key, w[at + 2], StringComparison.OrdinalIgnoreCase));
                    g.Value.Add(new KeyValuePair<string, string>(w[at + 2], string.Join(" ", w.Skip(at + 3))));
                    break;
            }
            return "";
        }

        string Parameters(string type, string name)
        {
            var e = Find(type, name);
            if (e == null) return "Entity not found";
            var sb = new StringBuilder(type + " '" + e.Name + "'\r\n");
            foreach (var g in e.Groups)
            {
                sb.Append(g.Key).Append("\r\n");
                foreach (var s in g.Value) sb.Append(s.Key).Append("  :  ").Append(s.Value).Append("\r\n");
                sb.Append(":dmkMcPar\r\n");
            }
            return sb.ToString();
        }

        string Size(string type, string name)
        {
            double[] l;
            if (type == "MODEL")
            {
                var models = Entities.Where(e => e.Type == "MODEL" && e.Limits != null && (name == "" || e == Find(type, name))).Select(e => e.Limits).ToList();
                if (models.Count == 0) return "No models";
                l = new double[6];
                for (int i = 0; i < 6; i++) l[i] = i < 3 ? models.Min(m => m[i]) : models.Max(m => m[i]);
            }
            else
            {
                l = Find(type, type == "BLOCK" ? "" : name)?.Limits;
                if (l == null) return "Entity not found";
            }
            if (type == "BLOCK")
                return "Block limits\r\nX: " + F(l[0]) + " " + F(l[3]) + "\r\nY: " + F(l[1]) + " " + F(l[4]) + "\r\nZ: " + F(l[2]) + " " + F(l[5]) + "\r\n";
            return "Size of " + type + "\r\nMin: " + F(l[0]) + " " + F(l[1]) + " " + F(l[2]) + "\r\nMax: " + F(l[3]) + " " + F(l[4]) + " " + F(l[5]) + "\r\n";
        }
    }
}
