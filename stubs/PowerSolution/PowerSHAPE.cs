// Stand-in for the PowerSHAPE host (ProgIds "PowerSHAPE.Application" and "PSSurfacer.Application") and
// its model document, reached late-bound by parts 007, 009 and 010. It holds models of plain entities
// (type, id, name, key points; composite curves also keep tangents) and answers from them.
// Entities are made by commands, one a line (Exec splits on line ends):
//   CREATE <ARC|COMPCURVE|CURVE|LINE|POINT|SOLID|SURFACE|WORKPLANE|TEXT|SYMBOL> ['name'] [words]
//     then "x y z" lines add key points (a curve whose last point is its first is closed),
//     "ScrolledText <text>" sets a text ($variables are replaced); ACCEPT, QUIT or SELECT ends it.
//     A new entity is the created list and the selection. Text has no font here: each character
//     takes a square of the text height.
//   SELECT CLEARLIST, SELECT WORKPLANES, [SELECT] ADD <TYPE> 'name', QUICK QUICKSELECTWIRE, DELETE, COPY,
//   CUT, PASTE, DISPLAY BLANKSELECTED|UNBLANK, EDIT MOVE then X|Y|Z <value> and APPLY,
//   CONVERT WIREFRAME (text becomes its closed outline), CONVERT COMPCURVE (one composite curve
//   through the selection's key points, which becomes the selection), TEXT HEIGHT <h>, STRING|LET <var> = <value>,
//   UNIT LENGTH mm|inches, DIALOG ON|OFF, PRINT CREATED.CLEARLIST,
//   FILE OPEN IFNONE, FILE OPEN NAME <file>, FILE IMPORT "<file>", FILE CLOSE SELECTED YES,
//   FILE SAVEAS SAVEASPATH <file> (a model file holds the commands that rebuild the model),
//   NESTINGEX SHEET <width> <height>, NESTINGEX PART 'closed curve' (nests the curve's area on the last sheet).
// Levels 0-999: each entity has one (its Level, 0 unless set), and a level is shown or not.
//   TOOLBAR LEVEL ON <n>, LEVEL POPUP RAISE <n> LEVEL POPUP SOLO (only n shown); the selection
//   filter's ALLLEVELS, INVERTLEVEL, SELECTLEVEL <n>, then ALL selects what is shown on its levels.
// Evaluate reads SELECTION|CREATED|UPDATED .NUMBER, .NAME[i], .TYPE[i], .OBJECT[i].<property>,
// .MIN_RANGE/.MAX_RANGE[.X|Y|Z]; <TYPE>['name'] or <TYPE>[ID n] .NAME, .ID, .TYPE, .EXISTS,
// .POINT.NUMBER, .POINT[i], .POSITION, .CLOSED, .MIN_RANGE|MIN_SIZE, .MAX_RANGE|MAX_SIZE; MODEL.SELECTED,
// UNIT[LENGTH].NAME, NESTINGEX.INFO. Every command line is kept in Commands. The environment
// variable POWERSHAPE_STANDIN_MODEL names a model file the session opens when it starts.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace PowerSolutionStandIn
{
    [ProgId("PowerSHAPE.Application")]
    public class PowerSHAPEApplication
    {
        internal static readonly string[,] Kinds = {
            { "ARC", "arc", "52" }, { "COMPCURVE", "composite curve", "59" }, { "CURVE", "curve", "53" },
            { "LINE", "line", "58" }, { "POINT", "point", "49" }, { "SOLID", "solid", "40" },
            { "SURFACE", "surface", "21" }, { "WORKPLANE", "workplane", "54" }, { "TEXT", "text", "61" },
            { "SYMBOL", "symbol", "60" } };
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public readonly List<PowerSHAPEDocument> Documents = new List<PowerSHAPEDocument>();
        public readonly List<string> Commands = new List<string>();
        public readonly Dictionary<string, string> Variables = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public PowerSHAPEDocument ActiveDocument { get; private set; }
        public string Units = "mm";
        public bool Dialogs = true;
        /// <summary>
        /// A fixed number in this stub, unlike the real host, which reports the version actually
        /// installed.
        /// </summary>
        public int Version { get; set; } = 9000;
        /// <summary>
        /// Setting this only stores the flag in this stub, as no window exists, unlike the real
        /// host, which shows or hides its application window.
        /// </summary>
        public bool Visible { get; set; }
        public int WindowState { get; set; }
        public bool FormsShown;
        public void ShowForms(bool show) => FormsShown = show;
        PSEntity _creating;
        double[] _move;
        HashSet<int> _filterLevels = PowerSHAPEDocument.AllLevels();
        List<PSEntity> _clipboard = new List<PSEntity>();

        public PowerSHAPEApplication()
        {
            string model = Environment.GetEnvironmentVariable("POWERSHAPE_STANDIN_MODEL");
            if (!string.IsNullOrEmpty(model)) Exec("FILE OPEN NAME " + model);
            else Exec("FILE OPEN IFNONE");
        }

        PowerSHAPEDocument Doc => ActiveDocument ?? throw new InvalidOperationException("No model is open");

        public void Exec(string commands)
        {
            foreach (var line in commands.Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
                if (line.Trim().Length > 0) Run(line.Trim());
        }

        internal static List<string> Words(string s)
        {
            var words = new List<string>();
            var sb = new StringBuilder();
            char quote = '\0';
            foreach (char c in s + " ")
            {
                if (quote != '\0') { if (c == quote) quote = '\0'; else sb.Append(c); }
                else if (c == '\'' || c == '"') { quote = c; sb.Append('\0'); }   // \0 marks a quoted word
                else if (char.IsWhiteSpace(c)) { if (sb.Length > 0) { words.Add(sb.ToString()); sb.Clear(); } }
                else sb.Append(c);
            }
            return words;
        }

        static bool Quoted(string word) => word.StartsWith("\0", StringComparison.Ordinal);
        static string Text(string word) => word.TrimStart('\0');

        internal static int KindIndex(string keyword)
        {
            for (int i = 0; i < Kinds.GetLength(0); i++) if (string.Equals(Kinds[i, 0], keyword, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }

        void Run(string line)
        {
            Commands.Add(line);
            var w = Words(line);
            var up = w.Select(x => Text(x).ToUpperInvariant()).ToList();
            double[] xyz = Coordinates(up);
            if (xyz != null) { if (_creating != null) _creating.AddPoint(xyz); else if (_move != null) _move = xyz; return; }
            string verb = up[0], second = up.Count > 1 ? up[1] : "";
            if (_move != null && up.Count == 2 && (verb == "X" || verb == "Y" || verb == "Z"))
            {
                _move["XYZ".IndexOf(verb[0])] = double.Parse(second, Inv);
                return;
            }
            if (verb == "SCROLLEDTEXT" && _creating != null)
            {
                _creating.Text = string.Join(" ", w.Skip(1).Select(x => Text(x).StartsWith("$") && Variables.ContainsKey(Text(x).Substring(1)) ? Variables[Text(x).Substring(1)] : Text(x)));
                return;
            }
            _creating = null;
            switch (verb)
            {
                case "CREATE":
                    int k = KindIndex(second);
                    if (k < 0) return;
                    var named = w.Skip(2).FirstOrDefault(Quoted);
                    _creating = Doc.Add(k, named == null ? null : Text(named));
                    Doc.Created = new List<PSEntity> { _creating };
                    Doc.Selection = new List<PSEntity> { _creating };
                    break;
                case "SELECT":
                    if (second == "CLEARLIST") Doc.Selection.Clear();
                    if (second == "WORKPLANES") Doc.Select(Doc.Entities.Where(e => e.Kind == KindIndex("WORKPLANE")));
                    if (second != "ADD") break;
                    w.RemoveAt(0);
                    up.RemoveAt(0);
                    goto case "ADD";
                case "ADD":
                    if (up.Count > 2) Doc.Select(Doc.Entities.Where(e => e.Kind == KindIndex(up[1]) && e.Is(Text(w[2]))));
                    break;
                case "TOOLBAR":
                    if (second == "LEVEL" && up.Count > 3 && up[2] == "ON") Doc.LevelsShown.Add(int.Parse(up[3], Inv));
                    break;
                case "LEVEL":
                    if (up.Count > 6 && up[6] == "SOLO") Doc.LevelsShown = new HashSet<int> { int.Parse(up[3], Inv) };
                    break;
                case "ALLLEVELS":
                    _filterLevels = PowerSHAPEDocument.AllLevels();
                    break;
                case "INVERTLEVEL":
                    _filterLevels.SymmetricExceptWith(PowerSHAPEDocument.AllLevels());
                    break;
                case "SELECTLEVEL":
                    _filterLevels.Add(int.Parse(second, Inv));
                    break;
                case "ALL":
                    Doc.Select(Doc.Entities.Where(e => !e.Blank && Doc.LevelsShown.Contains(e.Level) && _filterLevels.Contains(e.Level)));
                    break;
                case "QUICK":
                    if (second == "QUICKSELECTWIRE")
                        Doc.Selection = Doc.Entities.Where(e => !e.Blank && new[] { "ARC", "COMPCURVE", "CURVE", "LINE" }.Contains(Kinds[e.Kind, 0])).ToList();
                    break;
                case "DELETE":
                    Doc.Entities.RemoveAll(Doc.Selection.Contains);
                    Doc.Selection.Clear();
                    break;
                case "COPY":
                case "CUT":
                    _clipboard = Doc.Selection.Select(e => e.Clone()).ToList();
                    if (verb == "CUT") Run("DELETE");
                    break;
                case "PASTE":
                    Doc.Created = _clipboard.Select(e => Doc.Add(e.Kind, null, e)).ToList();
                    Doc.Selection = new List<PSEntity>(Doc.Created);
                    break;
                case "DISPLAY":
                    if (second == "BLANKSELECTED") { Doc.Selection.ForEach(e => e.Blank = true); Doc.Selection.Clear(); }
                    if (second == "UNBLANK") Doc.Entities.ForEach(e => e.Blank = false);
                    break;
                case "EDIT":
                    if (second == "MOVE") _move = new double[3];
                    break;
                case "APPLY":
                    if (_move != null) Doc.Selection.ForEach(e => e.Move(_move));
                    break;
                case "DISMISS":
                    _move = null;
                    break;
                case "CONVERT":
                    if (second == "COMPCURVE" && Doc.Selection.Count > 0)
                        Doc.CreateCompositeCurve(Doc.Selection.Count, Doc.Selection.Select(e => (object)e.CompositeId).ToArray(), 0, 1);
                    if (second == "WIREFRAME")
                        foreach (var t in Doc.Selection.Where(e => Kinds[e.Kind, 0] == "TEXT").ToList())
                        {
                            var r = t.Range();
                            var outline = Doc.Add(KindIndex("COMPCURVE"), null);
                            foreach (int c in new[] { 0, 1, 2, 3, 0 })
                                outline.AddPoint(new[] { r[c == 1 || c == 2 ? 3 : 0], r[c >= 2 ? 4 : 1], r[2] });
                            Doc.Entities.Remove(t);
                            Doc.Selection[Doc.Selection.IndexOf(t)] = outline;
                        }
                    break;
                case "TEXT":
                    if (second == "HEIGHT" && up.Count > 2) Doc.Selection.Where(e => Kinds[e.Kind, 0] == "TEXT").ToList().ForEach(e => e.Height = double.Parse(up[2], Inv));
                    break;
                case "STRING":
                case "LET":
                    int eq = up.IndexOf("=");
                    if (eq > 1 && eq + 1 < w.Count) Variables[Text(w[eq - 1])] = Text(w[eq + 1]);
                    break;
                case "UNIT":
                    if (second == "LENGTH" && up.Count > 2) Units = up[2] == "INCHES" ? "inches" : "mm";
                    break;
                case "DIALOG":
                    Dialogs = second == "ON";
                    break;
                case "PRINT":
                    if (second == "CREATED.CLEARLIST") Doc.Created.Clear();
                    break;
                case "FILE":
                    File(up, w, line);
                    break;
                case "NESTINGEX":
                    if (second == "SHEET" && up.Count > 3) Doc.Sheets.Add(new PSSheet { Width = double.Parse(up[2], Inv), Height = double.Parse(up[3], Inv) });
                    if (second == "PART" && up.Count > 2 && Doc.Sheets.Count > 0)
                    {
                        var part = Doc.Entities.FirstOrDefault(e => e.Is(Text(w[2])) && e.Closed);
                        if (part != null) Doc.Sheets[Doc.Sheets.Count - 1].Parts.Add(new KeyValuePair<string, double>(part.Name, part.Area()));
                    }
                    break;
            }
        }

        static double[] Coordinates(List<string> up)
        {
            double x, y, z;
            return up.Count == 3 && double.TryParse(up[0], NumberStyles.Float, Inv, out x) && double.TryParse(up[1], NumberStyles.Float, Inv, out y)
                && double.TryParse(up[2], NumberStyles.Float, Inv, out z) ? new[] { x, y, z } : null;
        }

        void File(List<string> up, List<string> w, string line)
        {
            string what = up.Count > 1 ? up[1] : "";
            if (what == "OPEN" && up.Count > 2 && up[2] == "IFNONE")
            {
                if (Documents.Count == 0) Open(new PowerSHAPEDocument((Documents.Count + 1).ToString(Inv)));
            }
            else if (what == "OPEN" && up.Count > 3 && up[2] == "NAME")
            {
                string path = Path(line, 3, w);
                Open(new PowerSHAPEDocument(System.IO.Path.GetFileNameWithoutExtension(path)));
                Read(path);
            }
            else if (what == "IMPORT" && up.Count > 2)
            {
                int before = Doc.Entities.Count;
                Read(Path(line, 2, w));
                Doc.Created = Doc.Entities.Skip(before).ToList();
            }
            else if (what == "CLOSE" && ActiveDocument != null)
            {
                Documents.Remove(ActiveDocument);
                ActiveDocument = Documents.LastOrDefault();
            }
            else if (what == "SAVEAS" && up.Count > 3)
            {
                string path = Path(line, 3, w);
                System.IO.File.WriteAllText(path.Replace('\\', '/'), Doc.Save());
                Doc.Name = System.IO.Path.GetFileNameWithoutExtension(path);
            }
        }

        // The file name is the rest of the line after the given number of words (quotes removed).
        static string Path(string line, int skip, List<string> w) =>
            Quoted(w[skip]) ? Text(w[skip]) : string.Join(" ", line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Skip(skip)).Trim('\'', '"');

        void Open(PowerSHAPEDocument doc)
        {
            Documents.Add(doc);
            ActiveDocument = doc;
            doc.App = this;
        }

        void Read(string path)
        {
            var lines = System.IO.File.ReadAllLines(path.Replace('\\', '/'));
            foreach (var l in lines) if (l.Trim().Length > 0) Run(l.Trim());
            _creating = null;
        }

        public object Evaluate(string info)
        {
            var seg = Segments(info);
            string head = seg[0].Key.ToUpperInvariant();
            switch (head)
            {
                case "SELECTION":
                case "CREATED":
                case "UPDATED":
                    var list = head == "SELECTION" ? Doc.Selection : head == "CREATED" ? Doc.Created : new List<PSEntity>();
                    string prop = seg.Count > 1 ? seg[1].Key.ToUpperInvariant() : "";
                    if (prop == "NUMBER") return list.Count;
                    if (prop == "MIN_RANGE" || prop == "MAX_RANGE")
                    {
                        if (list.Count == 0) throw new ArgumentException("Nothing in the list: " + info);
                        var ranges = list.Select(e => e.Range()).ToList();
                        var r = Enumerable.Range(0, 3).Select(i => prop == "MIN_RANGE" ? ranges.Min(x => x[i]) : ranges.Max(x => x[i + 3])).ToArray();
                        return Component(r, seg, 2, info);
                    }
                    int index = int.Parse(seg[1].Value ?? "-1", Inv);
                    if (index < 0 || index >= list.Count) throw new ArgumentException("Index out of range: " + info);
                    if (prop == "NAME") return list[index].Name;
                    if (prop == "TYPE") return Kinds[list[index].Kind, 1];
                    if (prop == "OBJECT") return Property(list[index], seg, 2, info);
                    break;
                case "MODEL":
                    if (seg.Count > 1 && seg[1].Key.ToUpperInvariant() == "SELECTED") return ActiveDocument?.Name ?? "";
                    break;
                case "UNIT":
                    return Units;
                case "NESTINGEX":
                    return Doc.NestingInfo();
                default:
                    int kind = KindIndex(head);
                    if (kind < 0 || seg[0].Value == null) break;
                    string key = seg[0].Value;
                    PSEntity ent = key.StartsWith("ID ", StringComparison.OrdinalIgnoreCase)
                        ? Doc.Entities.FirstOrDefault(e => e.Kind == kind && e.Id == int.Parse(key.Substring(3).Trim(), Inv))
                        : Doc.Entities.FirstOrDefault(e => e.Kind == kind && e.Is(key.Trim('\'', '"')));
                    if (seg.Count > 1 && seg[1].Key.ToUpperInvariant() == "EXISTS") return ent == null ? 0 : 1;
                    if (ent == null) throw new ArgumentException("No such entity: " + info);
                    return Property(ent, seg, 1, info);
            }
            throw new ArgumentException("Cannot evaluate: " + info);
        }

        object Property(PSEntity e, List<KeyValuePair<string, string>> seg, int at, string info)
        {
            string prop = seg.Count > at ? seg[at].Key.ToUpperInvariant() : "";
            switch (prop)
            {
                case "NAME": return e.Name;
                case "ID": return e.Id;
                case "TYPE": return Kinds[e.Kind, 1];
                case "EXISTS": return 1;
                case "CLOSED": return e.Closed ? 1 : 0;
                case "POSITION": return Component(e.Points[0], seg, at + 1, info);
                case "MIN_RANGE":
                case "MIN_SIZE": return Component(e.Range().Take(3).ToArray(), seg, at + 1, info);
                case "MAX_RANGE":
                case "MAX_SIZE": return Component(e.Range().Skip(3).ToArray(), seg, at + 1, info);
                case "POINT":
                    if (seg[at].Value == null && seg.Count > at + 1 && seg[at + 1].Key.ToUpperInvariant() == "NUMBER") return e.Points.Count;
                    return Component(e.Points[int.Parse(seg[at].Value, Inv) - 1], seg, at + 1, info);
            }
            throw new ArgumentException("Cannot evaluate: " + info);
        }

        static object Component(double[] p, List<KeyValuePair<string, string>> seg, int at, string info)
        {
            if (seg.Count <= at) return p.ToArray();
            int i = "XYZ".IndexOf(seg[at].Key.ToUpperInvariant());
            if (i < 0 || seg[at].Key.Length != 1) throw new ArgumentException("Cannot evaluate: " + info);
            return p[i];
        }

        // "a[1].b['x.y'].c" -> (a,1) (b,'x.y') (c,null)
        static List<KeyValuePair<string, string>> Segments(string info)
        {
            var seg = new List<KeyValuePair<string, string>>();
            string name = "", index = null;
            for (int i = 0; i <= info.Length; i++)
            {
                char c = i < info.Length ? info[i] : '.';
                if (c == '[')
                {
                    int end = i + 1;
                    char quote = '\0';
                    for (; end < info.Length && (quote != '\0' || info[end] != ']'); end++)
                        if (info[end] == '\'' || info[end] == '"') quote = quote == '\0' ? info[end] : quote == info[end] ? '\0' : quote;
                    index = info.Substring(i + 1, end - i - 1).Trim();
                    i = end;
                }
                else if (c == '.') { seg.Add(new KeyValuePair<string, string>(name.Trim(), index)); name = ""; index = null; }
                else name += c;
            }
            return seg;
        }

        public object EvaluateArray(string info, int number, object items) =>
            ((object[])items).Take(number).Select(s => (object)Convert.ToString(Evaluate(info + "." + s), Inv)).ToArray();
    }

    [ProgId("PSSurfacer.Application")]
    public class PSSurfacerApplication : PowerSHAPEApplication { }

    public class PSSheet
    {
        public double Width, Height;
        public readonly List<KeyValuePair<string, double>> Parts = new List<KeyValuePair<string, double>>();
    }
}
