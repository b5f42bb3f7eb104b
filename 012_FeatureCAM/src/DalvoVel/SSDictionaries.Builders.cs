/*
 * Builds, once at construction, the per-tool dictionaries for the tools used by enabled setups and
 * the per-setup entries, then serves them along with a header built on each call. The constructor
 * order matters: the label mappings must exist before BuildToolDictionary composes the details,
 * and tool entries start with an empty number and turret. The setup pass then fills those through
 * the tool maps before the final sort by tool number. The getters hand out the held lists
 * themselves, so a caller's changes show in later calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using FeatureCAM;

namespace DalvoVel
{
    /// <summary>
    /// The rest of SSDictionaries: its state, built once from the active document, and the header,
    /// tool and setup dictionaries that HTMLGenerator fills the templates from.
    /// </summary>
    internal partial class SSDictionaries
    {
        private Dictionary<tagFMFeatureType, string> operationFeatureTypeMappings = new Dictionary<tagFMFeatureType, string>();
        private Dictionary<string, string> toolDetailLabelMappings = new Dictionary<string, string>();
        /// <summary>
        /// Replaced by a sorted copy at the end of the constructor, so it holds a new list after
        /// construction.
        /// </summary>
        private List<Dictionary<string, string>> tools = new List<Dictionary<string, string>>();
        /// <summary>
        /// A setup's index here is one less than its {setup.number}.
        /// </summary>
        private List<Setup> setups = new List<Setup>();

        public SSDictionaries()
        {
            // Both mappings are built before the tools, because BuildToolDictionary reads the
            // label mappings for its details text.
            BuildFeatureTypeMappings();
            BuildToolDetailLabelMappings();
            foreach (IFMTool tool in SSUtil.GetUseOrderToolList())
                tools.Add(BuildToolDictionary(tool));
            // The operations fill the tools' numbers and turrets from the tool maps.
            BuildSetupDictionaries();
            // OrderBy keeps first-use order among equal numbers, and tools left without a number
            // sort last, e.g. numbers 3, none, 1 become 1, 3, none.
            tools = tools.OrderBy(ToolNumber).ToList();
        }

        private static int ToolNumber(Dictionary<string, string> tool)
        {
            int number;
            // The empty number set in BuildToolDictionary fails to parse, so it maps to
            // int.MaxValue.
            return int.TryParse(SSUtil.GetDictValue(tool, "{tool.number}"), out number) ? number : int.MaxValue;
        }

        /// <summary>Keys (matched as patterns) of the sheet's header.</summary>
        public Dictionary<string, string> GetHeaderDictionary()
        {
            // Built fresh on each call, so {date} is the call's date and the counts are those of
            // the lists built at construction.
            FMDocument doc = SSUtil.fc.ActiveDocument;
            Dictionary<string, string> header = new Dictionary<string, string>();
            SSUtil.SetDictValue(header, "{part.name}", doc.PartDocumentation.Title);
            SSUtil.SetDictValue(header, "{part.comments}", doc.PartDocumentation.Comments);
            SSUtil.SetDictValue(header, "{document.name}", doc.Name);
            SSUtil.SetDictValue(header, "{document.image}", Path.GetFileName(SSUtil.GetDocumentImagePath()));
            SSUtil.SetDictValue(header, "{date}", DateTime.Now.ToShortDateString());
            // The counts cover enabled setups only and each used tool once.
            SSUtil.SetDictValue(header, "{setup_count}", setups.Count.ToString());
            SSUtil.SetDictValue(header, "{tool_count}", tools.Count.ToString());
            return header;
        }

        /// <summary>One dictionary per tool of the enabled setups, by tool number.</summary>
        public List<Dictionary<string, string>> GetToolsDictionaryList()
        {
            return tools;
        }

        /// <summary>One entry per enabled setup, with its operations.</summary>
        public List<Setup> GetSetupsDictionaryList()
        {
            return setups;
        }

        private void BuildSetupDictionaries()
        {
            FMSetups docSetups = SSUtil.fc.ActiveDocument.Setups;
            for (int i = 0; i < docSetups.Count; i++)
            {
                // The setup collection is 1-based, hence Item(i + 1).
                FMSetup fcSetup = docSetups.Item(i + 1);
                // Disabled setups are skipped and not numbered, e.g. with the first setup disabled
                // the second gets number 1.
                if (!fcSetup.Enabled) continue;
                Setup setup = new Setup();
                int hours, minutes, seconds, tenths;
                fcSetup.TotalMachineTime(out hours, out minutes, out seconds, out tenths);
                SSUtil.SetDictValue(setup.mappings, "{setup.name}", fcSetup.Name);
                SSUtil.SetDictValue(setup.mappings, "{setup.number}", (setups.Count + 1).ToString());
                SSUtil.SetDictValue(setup.mappings, "{setup.fixture_id}", fcSetup.FixtureID);
                // Tenths are read but left out. Minutes and seconds are padded and hours are not,
                // e.g. 1 h 5 min 9 s gives 1:05:09.
                SSUtil.SetDictValue(setup.mappings, "{setup.time}", string.Format("{0}:{1:00}:{2:00}", hours, minutes, seconds));
                SSUtil.SetDictValue(setup.mappings, "{setup.image}", Path.GetFileName(SSUtil.GetSetupImagePath(fcSetup.Name)));
                setups.Add(setup);
                // The setup is added first, so the index passed, setups.Count - 1, is this setup's
                // entry.
                BuildOperationDictionary(fcSetup, setups.Count - 1);
            }
        }

        private static void SetNumber(Dictionary<string, string> dict, string key, double value)
        {
            // Rounded to four decimals and written in the current culture's number format, e.g.
            // 12.345678 gives 12.3457.
            SSUtil.SetDictValue(dict, key, Math.Round(value, 4).ToString());
        }

        private Dictionary<string, string> BuildToolDictionary(IFMTool tool)
        {
            Dictionary<string, string> t = new Dictionary<string, string>();
            SSUtil.SetDictValue(t, "{tool.name}", tool.Name);
            // These placeholders keep the keys present until the tool maps fill them; a tool that
            // no map matches keeps empty values.
            SSUtil.SetDictValue(t, "{tool.number}", "");
            SSUtil.SetDictValue(t, "{tool.turret_name}", "");
            // Only the first interface the tool matches in this chain supplies dimensions. A tool
            // matching none gets no dimension keys, so its details list only the remaining values.
            if (tool is IFMEndMill em)
            {
                SetNumber(t, "{tool.diameter}", em.Diameter);
                SetNumber(t, "{tool.shank_diameter}", em.ShankDiameter);
                SetNumber(t, "{tool.length}", em.CutterLength);
                SetNumber(t, "{tool.overall_length}", em.OverallLength);
                SetNumber(t, "{tool.end_radius}", em.EndRadius);
                SetNumber(t, "{tool.taper}", em.Taper);
                SetNumber(t, "{tool.flutes}", em.Flutes);
            }
            else if (tool is IFMFaceMill fm)
            {
                SetNumber(t, "{tool.diameter}", fm.Diameter);
                SetNumber(t, "{tool.teeth}", fm.Teeth);
                SetNumber(t, "{tool.effective_diameter}", fm.EffectiveDiameter);
                SetNumber(t, "{tool.tip_radius}", fm.TipRadius);
            }
            else if (tool is IFMBackBore bb)
            {
                SetNumber(t, "{tool.diameter}", bb.Diameter);
                SetNumber(t, "{tool.shank_diameter}", bb.ShankDiameter);
                SetNumber(t, "{tool.length}", bb.Length);
                SetNumber(t, "{tool.overall_length}", bb.OverallLength);
                SetNumber(t, "{tool.tip_radius}", bb.TipRadius);
            }
            else if (tool is IFMBoringBar bar)
            {
                SetNumber(t, "{tool.diameter}", bar.Diameter);
                SetNumber(t, "{tool.length}", bar.Length);
                SetNumber(t, "{tool.tip_radius}", bar.TipRadius);
            }
            else if (tool is IFMChamferMill cm)
            {
                SetNumber(t, "{tool.inner_diameter}", cm.InnerDiameter);
                SetNumber(t, "{tool.outer_diameter}", cm.OuterDiameter);
                SetNumber(t, "{tool.tip_radius}", cm.TipRadius);
                SetNumber(t, "{tool.shank_diameter}", cm.ShankDiameter);
                SetNumber(t, "{tool.overall_length}", cm.OverallLength);
                SetNumber(t, "{tool.teeth}", cm.NumberOfTeeth);
            }
            else if (tool is IFMCounterBore cb)
            {
                SetNumber(t, "{tool.diameter}", cb.Diameter);
                SetNumber(t, "{tool.pilot_diameter}", cb.PilotDiameter);
                SetNumber(t, "{tool.pilot_length}", cb.PilotLength);
                SetNumber(t, "{tool.shank_diameter}", cb.ShankDiameter);
                SetNumber(t, "{tool.length}", cb.Length);
                SetNumber(t, "{tool.overall_length}", cb.OverallLength);
                SetNumber(t, "{tool.flutes}", cb.Flutes);
            }
            else if (tool is IFMCounterSink cs)
            {
                SetNumber(t, "{tool.shank_diameter}", cs.ShankDiameter);
                SetNumber(t, "{tool.overall_length}", cs.OverallLength);
                SetNumber(t, "{tool.flutes}", cs.Flutes);
            }
            else if (tool is IFMPlungeMill pm)
            {
                SetNumber(t, "{tool.diameter}", pm.Diameter);
                SetNumber(t, "{tool.length}", pm.CutterLength);
                SetNumber(t, "{tool.overall_length}", pm.OverallLength);
                SetNumber(t, "{tool.shank_diameter}", pm.ShankDiameter);
                SetNumber(t, "{tool.number_of_inserts}", pm.NumberOfInserts);
                SetNumber(t, "{tool.insert_length}", pm.InsertLength);
            }
            else if (tool is IFMReam rm)
            {
                SetNumber(t, "{tool.diameter}", rm.Diameter);
                SetNumber(t, "{tool.shank_diameter}", rm.ShankDiameter);
                SetNumber(t, "{tool.length}", rm.Length);
                SetNumber(t, "{tool.overall_length}", rm.OverallLength);
                SetNumber(t, "{tool.flutes}", rm.Flutes);
                SetNumber(t, "{tool.taper}", rm.Taper);
            }
            else if (tool is IFMRoundingMill rnd)
            {
                SetNumber(t, "{tool.inner_diameter}", rnd.InnerDiameter);
                SetNumber(t, "{tool.outer_diameter}", rnd.OuterDiameter);
                SetNumber(t, "{tool.shank_diameter}", rnd.ShankDiameter);
                SetNumber(t, "{tool.teeth}", rnd.Teeth);
                SetNumber(t, "{tool.radius}", rnd.Radius);
                SetNumber(t, "{tool.overall_length}", rnd.OverallLength);
                SetNumber(t, "{tool.body_length}", rnd.TipToShoulderLength);
            }
            else if (tool is IFMLatheTool lt)
            {
                // A lathe tool's holder length is stored under the general length key.
                SetNumber(t, "{tool.length}", lt.HolderLength);
                SetNumber(t, "{tool.tip_radius}", lt.InsertTipRadius);
            }
            // Orientation and coolant are set for every tool kind, after the kind-specific keys.
            SSUtil.SetDictValue(t, "{tool.holder_orientation}", GetHolderOrientation(tool));
            SSUtil.SetDictValue(t, "{tool.coolant_override}", GetCoolantOverride(tool.CoolantOverride));

            string details = "", detailsPlain = "";
            // Keys with empty or missing values are skipped. The number and turret are still empty
            // here, so they never reach the details even if labelled. A diameter of 10 under label
            // L adds <b>L</b> 10<br/> to the HTML text and L 10 plus a newline to the plain text.
            foreach (KeyValuePair<string, string> label in toolDetailLabelMappings)
            {
                string value = SSUtil.GetDictValue(t, label.Key);
                if (value == "") continue;
                details += "<b>" + label.Value + "</b> " + value + "<br/>";
                detailsPlain += label.Value + " " + value + "\n";
            }
            SSUtil.SetDictValue(t, "{tool.details}", details);
            SSUtil.SetDictValue(t, "{tool.details_plain}", detailsPlain);

            string image = SSUtil.GetToolImagePath(tool.Name);
            // The 120 by 120 bitmap goes to the tool's path in the output folder, and only its
            // file name is stored for the template.
            SSUtil.fc.ActiveDocument.DrawToolToBMPFile(image, 120, 120, tool);
            SSUtil.SetDictValue(t, "{tool.image}", Path.GetFileName(image));
            return t;
        }
    }
}
