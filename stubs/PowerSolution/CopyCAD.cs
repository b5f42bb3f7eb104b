// Stand-in for the CopyCAD host's OLE document (ProgId "CopyCAD.Document"), reached late-bound by
// parts 007 and 009 (DoCommand, DoCommandEx, ExecuteEx). It keeps the settings it is told: ADVANCEDOPTS WINDOWS <kind> ON|OFF (INFORMATION,
// WARNING, MESSAGE, ERROR, STATUSDUP), SET <name> <value>, GUI ON|OFF. The command line answers
// PRINT <name> with the value set, and only while STATUSDUP is on. Every command is kept in Commands.
// Models (part 009's mesh transfer) are the DMT files they were read from: GET FILE '<file>' makes the
// active model (named after the file), SAVE MODEL '<name>' DMT '<file>' writes it back, PRINT ENTITY
// MODEL lists the models with "*" before the active one.
using System;
using System.Collections.Generic;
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
        public readonly Dictionary<string, byte[]> Models = new Dictionary<string, byte[]>(StringComparer.OrdinalIgnoreCase);
        public string ActiveModel = "";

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
            if (verb == "ADVANCEDOPTS" && w.Length == 4 && w[1].ToUpperInvariant() == "WINDOWS")
                Windows[w[2]] = w[3].ToUpperInvariant() == "ON";
            else if (verb == "SET" && w.Length >= 3)
                Settings[w[1]] = string.Join(" ", w, 2, w.Length - 2);
            else if (verb == "GET" && w.Length == 3 && w[1].ToUpperInvariant() == "FILE")
                Models[ActiveModel = Path.GetFileNameWithoutExtension(w[2].Trim('\'').Replace('\\', '/'))] = File.ReadAllBytes(w[2].Trim('\''));
            else if (verb == "SAVE" && w.Length == 5 && w[3].ToUpperInvariant() == "DMT" && Models.ContainsKey(w[2].Trim('\'')))
                File.WriteAllBytes(w[4].Trim('\''), Models[w[2].Trim('\'')]);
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
    }
}
