/*
 * Exports the tool crib of the document open in a running FeatureCAM instance into one JSON
 * tool-library file. Export_Click attaches over COM and checks the inputs. It then walks each tool
 * collection in a fixed order and, for each tool, calls the writers in sequence: a geometry
 * writer, a holder writer, a post-process writer, a shaft writer for some milling kinds,
 * CuttingParameters and ToolEnd. Every writer appends text to the shared static Lines buffer; each
 * tool object is left open and is closed by the next tool's writer once NotFirst is true, or by
 * the closing lines after the last loop. Milling holders become diameter and height segments by
 * saving the holder as an STL, importing it into the empty document, revolving it into a profile
 * and sampling points, while coolant names are mapped through ten combo boxes the user sets before
 * exporting.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Interop;
using FeatureCAM;

namespace FusionToolsExporter
{
    public partial class MainWindow : Window
    {
        /// <summary>
        /// COM handle to the running FeatureCAM application, set again at the start of every
        /// export.
        /// </summary>
        public static FeatureCAM.Application fc = null;
        /// <summary>
        /// Active document, kept static because ConvertHolderToPoints imports into it and deletes
        /// from it; it must hold no models when an export starts.
        /// </summary>
        public static FMDocument Doc = null;
        /// <summary>
        /// Output buffer: each writer appends JSON lines here in call order, and Export_Click
        /// writes the whole buffer to disk in one pass at the end. Indentation and commas are baked
        /// into each string, so the validity of the file depends entirely on the order of the
        /// writer calls.
        /// </summary>
        public static List<string> Lines = new List<string>();
        /// <summary>
        /// Temporary STL path shared by SaveHolderGeomAsSTL and ConvertHolderToPoints; every tool
        /// overwrites the same file.
        /// </summary>
        public static string SavePath = "";

        /// <summary>
        /// Fills the coolant choice list and binds that one list to all ten coolant combo boxes.
        /// FusionCoolants is an instance field initializer, so it already exists when this body
        /// runs even though it is declared below. The strings added here must match those
        /// ConvertFusionCoolanttoJson compares against exactly, or a selection falls through to
        /// disabled.
        /// </summary>
        public MainWindow()
        {
            InitializeComponent();
            FusionCoolants.Add("Disabled");
            FusionCoolants.Add("Flood");
            FusionCoolants.Add("Mist");
            FusionCoolants.Add("Through tool");
            FusionCoolants.Add("Air");
            FusionCoolants.Add("Air through tool");
            FusionCoolants.Add("Suction");
            FusionCoolants.Add("Flood and mist");
            FusionCoolants.Add("Flood and through tool");

            // All combos share one list object; List<T> raises no change notifications, so items
            // added after binding would not appear by themselves.
            FCAM_Flood.ItemsSource = FusionCoolants;
            FCAM_Mist.ItemsSource = FusionCoolants;
            FCAM_Coolant3.ItemsSource = FusionCoolants;
            FCAM_Coolant4.ItemsSource = FusionCoolants;
            FCAM_Coolant5.ItemsSource = FusionCoolants;
            FCAM_Coolant6.ItemsSource = FusionCoolants;
            FCAM_Coolant7.ItemsSource = FusionCoolants;
            FCAM_Coolant8.ItemsSource = FusionCoolants;
            FCAM_Coolant9.ItemsSource = FusionCoolants;
            FCAM_None.ItemsSource = FusionCoolants;
        }
        /// <summary>
        /// Choices offered in each coolant combo box, shown in the order they are added.
        /// </summary>
        List<string> FusionCoolants = new List<string>();

        /// <summary>
        /// Runs the whole export on the UI thread: attach, validate, size the progress bar, choose
        /// the output path, write the JSON header, emit one object per tool for each collection,
        /// write the footer, save and close the window. Locals such as FusionType, pieces2,
        /// GrooveToolType and NotFirst are declared once and live across all loop iterations, so a
        /// value set for one tool remains in place for later tools unless it is reassigned.
        /// </summary>
        private void Export_Click(object sender, RoutedEventArgs e)
        {
            FMToolCrib Crib = null;
            // Parallel lists filled by ConvertHolderToPoints for each tool: index i in both lists
            // is one sampled holder point.
            List<double> X_Coordinates;
            List<double> Z_Coordinates;
            double LastZPos = 0;
            string FileUnits = "inches";
            string TaperedType = "";
            string FusionType = "";
            string OutputFilePath = "";
            // False until ToolEnd has run once; each writer that opens a tool object checks it to
            // decide whether the previous object must first be closed with a brace and comma.
            bool NotFirst = false;
            // Form curve pieces; pieces2 holds the converted geometry handed to WriteTool, which
            // reads it only when the tool is a form tool.
            FMGeoms pieces = null;
            FMGeoms pieces2 = null;
            // Holder style string for grooving and threading tools, written by WriteTurningHolder
            // as THSC.
            string GrooveToolType = null;
            string InsertType;
            // numberOfTools becomes the progress bar maximum; CurrentTool is incremented at the
            // top of each tool iteration.
            int numberOfTools = 0;
            int CurrentTool = 0;
            // Switches the thread to the invariant culture, so that doubles concatenated into the
            // JSON and the parsed tolerance use a period as the decimal separator. Under a comma
            // culture, 1.5 would be written as 1,5, and the JSON numbers would break.
            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
            try
            {
                // GetActiveObject returns the FeatureCAM instance registered as running under this
                // ProgID and throws when none is registered; a failure on either of these lines
                // lands in the catch.
                fc = (FeatureCAM.Application)Marshal.GetActiveObject("FeatureCAM.Application");
                Doc = (FMDocument)fc.ActiveDocument;
            }
            catch (Exception er)
            {
                // The window is closed and the return keeps the rest of the handler from running
                // without a document.
                System.Windows.MessageBox.Show("Unable to find FeatureCAM");
                this.Close();
                return;
            }
             
            // One fixed temp file is reused for every tool's holder, so the save and the import
            // inside each loop iteration must stay paired.
            SavePath = Path.GetTempPath() + "\\TempHolder.stl";

            // ConvertHolderToPoints assumes the imported STL is Models.Item(1) and deletes it
            // afterwards, which works only when the document starts with no models.
            if (Doc.Models.Count > 0)
            {
                System.Windows.MessageBox.Show("The file needs to be empty, please create an empty file");
                return;
            }
            // A path is required only for the local-file option; the other option builds its own
            // path below.
            if (OutputPath.Text == "" && ExportLocal.IsChecked == true)
            {
                System.Windows.MessageBox.Show("Please select a save location for the database");
                return;
            }
            // The tolerance is parsed again with Double.Parse inside every loop, which relies on
            // this check having passed.
            if (!Double.TryParse(Export_Tolerance.Text, out _))
            {
                System.Windows.MessageBox.Show("Please enter a numeric export tolerance");
                return;
            }
            // Tool crib currently active in the document; every collection walked below comes from
            // it.
            Crib = Doc.ActiveToolCribObj;

            
            // The sum of the collection counts sets the progress range: a crib of 3 end mills and
            // 2 taps gives 5, and the label then runs from 1/5 to 5/5.
            numberOfTools = Crib.BackBores.Count + Crib.BoringBars.Count + Crib.ChamferMills.Count 
                + Crib.CounterBores.Count + Crib.CounterSinks.Count + Crib.EndMills.Count 
                + Crib.FaceMills.Count + Crib.GrooveTools.Count + Crib.PlungeRoughers.Count 
                + Crib.Reamers.Count + Crib.RoundingMills.Count + Crib.SideMills.Count
                + Crib.SpotDrills.Count + Crib.Taps.Count + Crib.ThreadingTools.Count 
                + Crib.ThreadMills.Count + Crib.TurningTools.Count + Crib.TwistDrills.Count;
            progressBar.Maximum = numberOfTools;

            // With ExportLocal checked, the file goes to the chosen path. Otherwise it goes to a
            // fixed library folder under the roaming application data, named after the crib plus
            // the current date and time.
            if (ExportLocal.IsChecked == true)
            {
                OutputFilePath = OutputPath.Text;
            }
            else
            {
                // Colons and slashes from the current date and time are replaced because they are
                // not allowed in Windows file names.
                OutputFilePath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\Autodesk\\CAM360\\libraries\\Local\\" + Crib.Name + " - " + DateTime.Now.ToString().Replace(":", "-").Replace("/", "-") + ".json";
            }

            // Lines is static, so it is cleared before the header is written to drop anything left
            // over from an earlier export in the same process.
            Lines.Clear();
            // Opens the root object and its data array; each tool object in between becomes a
            // member of the array, which is closed after the last loop.
            Lines.Add("{");
            Lines.Add("    \"data\": [");
            

            // Per-tool sequence shared by the milling loops: progress update, units, type choice,
            // coolant mapping, holder STL export and sampling, then WriteTool, WriteHolder,
            // PostProcessor, AddShank, CuttingParameters and ToolEnd. The order matters because
            // each writer adds the next run of keys to the same open JSON object.
            foreach (FMEndMill Tool in Crib.EndMills)
            {
                CurrentTool++;
                // The label and bar are updated for every tool, so the user can see how far the
                // export has got.
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                // Invoking synchronously at Background priority from the UI thread makes the
                // dispatcher first run queued work of higher priority, such as layout and
                // rendering, so the bar can repaint while this handler keeps the thread busy.
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                // Units are taken per tool, so one file can mix inch and millimetre entries;
                // ToolEnd writes the value into each tool's unit key.
                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                // The type chain is checked in order, so a tool with both a taper and a corner
                // radius becomes a tapered mill. For example, with diameter 10: end radius 0 and
                // taper 0 gives flat end mill, end radius 2 gives bull nose because 2 < 5, and end
                // radius 5 with the ball flag gives ball end mill. Form tools skip all of these
                // and reach the last branch.
                if (Tool.EndRadius == 0 && Tool.Taper == 0 && !Tool.IsFormTool)
                {
                    TaperedType = "";
                    FusionType = "flat end mill";
                }
                else if (Tool.Taper > 0 && !Tool.IsFormTool)
                {
                    TaperedType = "";
                    FusionType = "tapered mill";
                }
                else if (Tool.EndRadius > 0 && Tool.EndRadius < (Tool.Diameter / 2) && !Tool.IsFormTool)
                {
                    TaperedType = "";
                    FusionType = "bull nose end mill";
                }
                else if (Tool.IsBallEnd && !Tool.IsFormTool)
                {
                    TaperedType = "";
                    FusionType = "ball end mill";
                }
                else if (Tool.IsFormTool)
                {
                    TaperedType = "";
                    FusionType = "form mill";
                }

                // The enum member name, such as eCT_Flood, is what GetFusionCoolant matches on, so
                // the coolant mapping depends on those names.
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);

                // Writes the holder solid to SavePath in the tool's own units;
                // ConvertHolderToPoints imports that file next, so these two calls must stay
                // together and in this order.
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                // Produces parallel lists of holder diameters and heights, sampled at the export
                // tolerance, for WriteHolder below.
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));

                // For form tools, only the first item of the form curve collection is converted to
                // geometry, and its pieces become the profile that WriteTool writes through
                // ExtractFormToolSegment. A form curve with no items leaves pieces2 as it was.
                if (Tool.IsFormTool)
                {
                    pieces = Tool.GetCopyOfFormCurve(Tool.Metric);
                    if (pieces.Count > 0)
                    {
                        pieces2 = pieces.Item(1).ToGeometry(Tool.Metric); 
                    }
                }

                // The flute count fills NOF while NT is 0. Cutter length serves as both flute
                // length and shoulder length, and the zero arguments leave drill tip angle, pitch,
                // thread angle and tip diameter at 0.
                WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.CutterLength, Tool.Flutes, 0, Tool.OverallLength, Tool.EndRadius, Tool.ShankDiameter, 0, Tool.Taper, 0, Tool.CutterLength, 0, 0, NotFirst, Tool.IsFormTool, pieces2, FusionType);
                // isFormTool is passed as false, so the holder is written as stacked diameter
                // segments rather than as a profile.
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.CutterLength, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                // AddShank writes only when its last argument is true, so here only form end mills
                // get a shaft. Its height is the part of the overall length above the cutter; for
                // example, overall 75 minus cutter 25 gives 50.
                AddShank(Tool.OverallLength - Tool.CutterLength, Tool.ShankDiameter, 0, 0, 0, 0, Tool.IsFormTool);
                // Every milling tool gets the same starting preset: feed per rev 0.01, feed per
                // tooth 0.001 and speed 1000. Only the diameter varies, and it drives the spindle
                // speed computed inside CuttingParameters.
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                // Writes the closing keys and sets NotFirst, which makes the next tool's writer
                // emit the brace and comma that close this object.
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Face mills are always written as type face mill and get no shaft, because AddShank
            // is called with false.
            foreach (FMFaceMill Tool in Crib.FaceMills)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "face mill";
               
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);

                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                // A chamfered corner is written with the effective diameter as DC and a 45 degree
                // taper; otherwise the nominal diameter is used with no taper. In both cases the
                // nominal diameter is also passed as the shaft diameter, and the exposed length as
                // the overall length.
                if (Tool.CornerIsChamfer)
                {
                    WriteTool(Tool.Name, Coolant, Tool.EffectiveDiameter, Tool.ExposedLength, Tool.Height, Tool.Teeth, 0, Tool.ExposedLength, Tool.TipRadius, Tool.Diameter, 0, 45, 0, Tool.Height, 0, 0, NotFirst, false, pieces2, FusionType);
                }
                else
                {
                    WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.Height, Tool.Teeth, 0, Tool.ExposedLength, Tool.TipRadius, Tool.Diameter, 0, 0, 0, Tool.Height, 0, 0, NotFirst, false, pieces2, FusionType);
                }
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.Height, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.ExposedLength - Tool.Height, Tool.Diameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Plunge roughers are written as flat end mills, with the insert count as flutes and
            // the insert tip radius as the corner radius.
            foreach (FMPlungeMill Tool in Crib.PlungeRoughers)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "flat end mill";

                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.CutterLength, Tool.NumberOfInserts, 0, Tool.OverallLength, Tool.InsertTipRadius, Tool.ShankDiameter, 0, 0, 0, Tool.CutterLength, 0, 0, NotFirst, false, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.CutterLength, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.ExposedLength - Tool.CutterLength, Tool.Diameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Probes use the ball diameter as both the cutting diameter and the flute length, and
            // their shaft is always written because AddShank gets true.
            foreach (FMProbe Tool in Crib.Probes)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "probe";

                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                WriteTool(Tool.Name, Coolant, Tool.BallDiameter, Tool.OverallLength, Tool.BallDiameter, 0, 0, Tool.OverallLength, 0, Tool.StemDiameter, 0, 0, 0, Tool.ExposedLength, 0, 0, NotFirst, false, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.BallDiameter, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                // The upper shank diameter is passed as the third diameter, so a non-zero value
                // produces three shaft segments. The first height is what remains of the overall
                // length after the ball and the shank length; for example, 100 - 6 - 40 = 54.
                AddShank((Tool.OverallLength - Tool.BallDiameter) - Tool.ShankLength, Tool.StemDiameter, Tool.TaperLength, Tool.LowerShankDiameter, Tool.ShankLength, Tool.UpperShankDiameter, true);
                CuttingParameters(0.01, 0.001, 1000, Tool.BallDiameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }


            // Reamers are split by taper: straight ones keep the reamer type, and tapered ones
            // become tapered mills with a reduced diameter.
            foreach (FMReam Tool in Crib.Reamers)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                if (Tool.Taper > 0)
                {
                    FusionType = "tapered mill";
                    // The message box appears once per tapered reamer and holds the export until
                    // it is dismissed.
                    System.Windows.MessageBox.Show("Fusion does not support taper reamers, a tapered endmill will be created instead");
                    // The written diameter shrinks by twice the radial change along the flute: D -
                    // 2 * L * tan(taper). With D 10, taper 1 degree and length 20, tan(1°) is
                    // about 0.017455, so DC is 10 - 0.698 = 9.302.
                    WriteTool(Tool.Name, Coolant, Tool.Diameter-((Math.Tan((Tool.Taper*Math.PI)/180))*Tool.Length*2), Tool.ExposedLength, Tool.Length, Tool.Flutes, 0, Tool.OverallLength, 0, Tool.ShankDiameter, 0, Tool.Taper, 0, Tool.Length, 0, 0, NotFirst, false, pieces2, FusionType);

                }
                else
                {
                    FusionType = "reamer";
                    WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.Length, Tool.Flutes, 0, Tool.OverallLength, 0, Tool.ShankDiameter, 0, Tool.Taper, 0, Tool.Length, 0, 0, NotFirst, false, pieces2, FusionType);
                }
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.Length, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.ExposedLength - Tool.Length, Tool.Diameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Rounding mills are written as radius mills. The inner diameter becomes DC, the
            // corner radius is the tool radius, and flute and shoulder length are twice the
            // radius; radius 3 gives 6.
            foreach (FMRoundingMill Tool in Crib.RoundingMills)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "radius mill";

                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                WriteTool(Tool.Name, Coolant, Tool.InnerDiameter, Tool.ExposedLength, Tool.Radius*2, Tool.Teeth, 0, Tool.OverallLength, Tool.Radius, Tool.ShankDiameter, 0, 0, 0, Tool.Radius*2, 0, 0, NotFirst, false, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.Radius, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.OverallLength - Tool.Radius, Tool.ShankDiameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.InnerDiameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Side mills are written as slot mills, with the cutter width as flute length and the
            // neck length as shoulder length.
            foreach (FMSideMill Tool in Crib.SideMills)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "slot mill";

                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.CutterWidth, Tool.Teeth, 0, Tool.OverallLength, Tool.TipRadius, Tool.ShankDiameter, 0, 0, 0, Tool.NeckLength, 0, 0, NotFirst, Tool.IsFormTool, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.CutterWidth, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                // With both third-segment arguments zero but the second height non-zero, AddShank
                // writes two segments, Height2 first. Neck 30, width 6 and overall 80 give 50 at
                // shank diameter, then 24 at arbor diameter.
                AddShank(Tool.NeckLength - Tool.CutterWidth, Tool.ArborDiameter, Tool.OverallLength - Tool.NeckLength, Tool.ShankDiameter, 0, 0, true);
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }


            // Center drills and spot drills share this loop; the flag changes only the type
            // string, which WriteTool uses to choose tip-diameter and tip-length.
            foreach (FMSpotDrill Tool in Crib.SpotDrills)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                if (Tool.IsCenterDrill)
                {
                    FusionType = "center drill";
                }
                else
                {
                    FusionType = "spot drill";
                }

                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                // The flute count is fixed at 2, the tip angle goes to SIG and the center drill
                // included angle to TA. For the center drill type, WriteTool reuses Length as both
                // tip diameter and tip length.
                WriteTool(Tool.Name, Coolant, Tool.BodyDiameter, Tool.ExposedLength, Tool.Length, 2, 0, Tool.OverallLength, 0, Tool.BodyDiameter, Tool.TipAngle, Tool.CenterDrillIncludedAngle, 0, Tool.Length, 0, 0, NotFirst, false, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.Length, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.ExposedLength - Tool.BodyDiameter, Tool.Diameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Form twist drills are written as form mills, with their first form curve item as the
            // profile; other drills use the drill type with the point angle as SIG.
            foreach (FMTwistDrill Tool in Crib.TwistDrills)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                if (Tool.IsFormTool)
                {
                    pieces = Tool.GetCopyOfFormCurve(Tool.Metric);
                    if (pieces.Count > 0)
                    {
                        pieces2 = pieces.Item(1).ToGeometry(Tool.Metric);
                    }
                    FusionType = "form mill";
                }
                else
                {
                    FusionType = "drill";
                }

                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.Length, 2, 0, Tool.OverallLength, 0, Tool.Diameter, Tool.angle, 0, 0, Tool.Length, 0, 0, NotFirst, Tool.IsFormTool, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.Length, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.ExposedLength - Tool.Length, Tool.Diameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Taps get a left-hand or right-hand type from the hand flag, two flutes, and the
            // thread value as pitch.
            foreach (FMTap Tool in Crib.Taps)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                if (Tool.IsLeftHandTool)
                {
                    FusionType = "tap left hand";
                }
                else
                {
                    FusionType = "tap right hand";
                }

                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                // Metric taps write the reciprocal of the thread value as TP, while inch taps
                // write it unchanged; a metric value of 2 gives 0.5.
                if (Tool.Metric)
                {
                    WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.Length, 2, 0, Tool.OverallLength, 0, Tool.Diameter, 0, 0, 1.0/Tool.thread, Tool.Length, 0, 0, NotFirst, false, pieces2, FusionType);
                    
                }
                else
                {
                    WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.Length, 2, 0, Tool.OverallLength, 0, Tool.Diameter, 0, 0, Tool.thread, Tool.Length, 0, 0, NotFirst, false, pieces2, FusionType);
                }
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.Length, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.ExposedLength - Tool.Length, Tool.Diameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }
            // For thread mills, the thread profile angle is fixed at 60 degrees and MaxPitch is
            // written as TP.
            foreach (FMThreadMill Tool in Crib.ThreadMills)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "thread mill";
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                // The cutter length is snapped to a whole number of pitches, and that count is
                // written as NT. For example, length 10 and pitch 1.5 give 6.67, which rounds to 7
                // teeth and a flute length of 10.5. Math.Round without a mode rounds halves to
                // even, so 2.5 pitches gives 2.
                WriteTool(Tool.Name, Coolant, Tool.CutterDiameter, Tool.ExposedLength, Math.Round(Tool.CutterLength / Tool.MaxPitch,0) * Tool.MaxPitch, Tool.Flutes, Math.Round(Tool.CutterLength / Tool.MaxPitch,0), Tool.OverallLength, 0, Tool.ShankDiameter, 0, Tool.Taper, Tool.MaxPitch, Tool.BodyLength, 60, 0, NotFirst, false, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.CutterLength, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                // AddShank writes the Height2 segment first, overall minus body length at shank
                // diameter, then body minus cutter length at body diameter. CuttingParameters uses
                // the body diameter for this kind.
                AddShank(Tool.BodyLength - Tool.CutterLength, Tool.BodyDiameter, Tool.OverallLength - Tool.BodyLength, Tool.ShankDiameter, 0, 0, true);
                CuttingParameters(0.01, 0.001, 1000, Tool.BodyDiameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }
            // Counterbores use their length as both flute and shoulder length and get no shaft.
            foreach (FMCounterBore Tool in Crib.CounterBores)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "counter bore";
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.Length, Tool.Flutes, 0, Tool.OverallLength, 0, Tool.ShankDiameter, 0, 0, 0, Tool.Length, 0, 0, NotFirst, false, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.Length, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.OverallLength - Tool.Length, Tool.ShankDiameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            foreach (FMCounterSink Tool in Crib.CounterSinks)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "counter sink";
                // The cone height comes from the diameter difference and half the included angle:
                // half the difference divided by tan of half the angle. Body 12, flat 2 and angle
                // 90 give 5 / tan 45° = 5.
                double Height = ((Tool.BodyDiameter - Tool.FlatDiameter)/2)/(Math.Tan((Tool.angle/2)*Math.PI/180));
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                // The flute count fills both NOF and NT and the included angle goes to SIG. The
                // flat diameter is passed last, so WriteTool uses it as tip-diameter for this
                // type.
                WriteTool(Tool.Name, Coolant, Tool.BodyDiameter, Tool.ExposedLength, Height, Tool.Flutes, Tool.Flutes, Tool.OverallLength, 0, Tool.ShankDiameter, Tool.angle, 0, 0, Height, 0, Tool.FlatDiameter, NotFirst, false, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Height, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.OverallLength - Height, Tool.ShankDiameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.BodyDiameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            foreach (FMChamferMill Tool in Crib.ChamferMills)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "chamfer mill";
                // Unlike the countersink, the full angle goes into tan here. Outer 12, inner 2 and
                // angle 45 give 5 / tan 45° = 5, while angle 30 gives 5 / 0.577 ≈ 8.66.
                double Height = ((Tool.OuterDiameter - Tool.InnerDiameter) / 2) / (Math.Tan(Tool.angle * Math.PI / 180));
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                // The angle fills both SIG and TA, and the inner diameter becomes tip-diameter.
                WriteTool(Tool.Name, Coolant, Tool.OuterDiameter, Tool.ExposedLength, Height, Tool.NumberOfTeeth, Tool.NumberOfTeeth, Tool.OverallLength, 0, Tool.ShankDiameter, Tool.angle, Tool.angle, 0, Height, 0, Tool.InnerDiameter, NotFirst, false, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Height, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.OverallLength - Height, Tool.ShankDiameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.OuterDiameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Back bores are written as slot mills with a single flute and the tip radius as
            // corner radius.
            foreach (FMBackBore Tool in Crib.BackBores)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "slot mill";
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.Length, 1, 0, Tool.OverallLength, Tool.TipRadius, Tool.ShankDiameter, 0, 0, 0, Tool.Length, 0, 0, NotFirst, false, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.Length, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.OverallLength - Tool.Length, Tool.ShankDiameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Boring bars in this milling path use one flute and the exposed length as the overall
            // length; the shaft call passes false, so no shaft is written.
            foreach (FMBoringBar Tool in Crib.BoringBars)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }

                FusionType = "boring bar";
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                Tool.SaveHolderGeomAsSTL(SavePath, Tool.Metric);
                ConvertHolderToPoints(Tool.Holder, Crib, out X_Coordinates, out Z_Coordinates, Double.Parse(Export_Tolerance.Text));
                WriteTool(Tool.Name, Coolant, Tool.Diameter, Tool.ExposedLength, Tool.Length, 1, 0, Tool.ExposedLength, 0, Tool.Diameter, 0, 0, 0, Tool.Length, 0, 0, NotFirst, false, pieces2, FusionType);
                WriteHolder(Tool.Holder, X_Coordinates, Z_Coordinates, false, Tool.Length, Tool.ExposedLength, FileUnits, out LastZPos);
                PostProcessor(Tool.Name, Tool.DefToolSlot);
                AddShank(Tool.ExposedLength - Tool.Length, Tool.Diameter, 0, 0, 0, 0, false);
                CuttingParameters(0.01, 0.001, 1000, Tool.Diameter, Coolant, "Milling");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Turning tools skip the STL holder path; their holder is described from dimensions by
            // WriteTurningHolder. The writers run in the order WriteTurningTools,
            // WriteTurningHolder, PostProcessorTurning, CuttingParameters and ToolEnd.
            foreach (FMLatheTool Tool in Crib.TurningTools)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                // The shape string chosen here decides which geometry block WriteTurningTools
                // writes; an unlisted shape yields an empty string and the generic insert block.
                GetInsertShape(Tool.InsertShape, out InsertType);
                // Maps holder orientation and hand to holder kind, type string, tool angle and
                // spin direction, and FusionType is assigned through the out parameter.
                GetHolderOrientation(Tool.HolderOrientation, Tool.IsLeftHandTool, Tool.DefaultBAxisAngle, out bool IsCW, out string Orientation, out string HolderType, Tool.InsertTipAngle, Tool.angle, out FusionType, out double FusionToolAngle);
                WriteTurningTools(Tool.Name, Tool.InscrCircDia, Tool.InsertTipRadius, InsertType, NotFirst, 0, false);
                // The holder height is passed both as head length and as shank width; the relief
                // angle decides CW and the leading and trailing angles.
                WriteTurningHolder(Tool.Holder, Tool.IsLeftHandTool, Tool.HolderHeight, Tool.HolderLength, Tool.angle, Tool.HolderHeight, HolderType, Tool.IsLeftHandTool, Tool.InsertTipAngle, "", 0, FusionToolAngle);
                PostProcessorTurning(Tool.Name, Tool.DefToolSlot, Tool.IsLeftHandTool, FusionToolAngle, IsCW, Tool.angle);
                // Turning presets use feed per rev 0.01 and surface speed 1000. A diameter of 0 is
                // passed because the turning branch computes no spindle speed.
                CuttingParameters(0.01, 0.01, 1000, 0, Coolant, "Turning");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Grooving tools use GetHolderOrientation for the tool angle and spin direction, then
            // overwrite the type string with turning grooving.
            foreach (FMLatheTool Tool in Crib.GrooveTools)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                GetInsertShape(Tool.InsertShape, out InsertType);
                GetHolderOrientation(Tool.HolderOrientation, Tool.IsLeftHandTool, Tool.DefaultBAxisAngle, out bool IsCW, out string Orientation, out string HolderType, Tool.InsertTipAngle, Tool.angle, out FusionType, out double FusionToolAngle);
                FusionType = "turning grooving";
                // The holder style follows the groove type. OD grooves are face or external
                // according to the side-cut flag, ID grooves are internal, and face grooves are
                // external at tool angle 90 or 270 and face otherwise.
                if(Tool.Type == tagFMTurnToolType.eTTT_ODGroove)
                {
                    if (Tool.IsSideCut)
                    {
                        GrooveToolType = "groove face";
                    }
                    else
                    {
                        GrooveToolType = "groove external";
                    }
                }
                else if (Tool.Type == tagFMTurnToolType.eTTT_IDGroove)
                {
                    GrooveToolType = "groove internal";
                }
                else if (Tool.Type == tagFMTurnToolType.eTTT_FaceGroove)
                {
                    if (FusionToolAngle == 270 || FusionToolAngle == 90)
                    {
                        GrooveToolType = "groove external";
                    } 
                    else
                    {
                        GrooveToolType = "groove face";
                    }
                }
                // The insert width fills the inscribed-circle slot, which for the groove square
                // shape WriteTurningTools writes as groove and insert width; depth sets LH and
                // OAL.
                WriteTurningTools(Tool.Name, Tool.InsertWidth, Tool.InsertTipRadius, InsertType, NotFirst, Tool.Depth, false);
                // Depth is passed as both head length and insert depth, and the holder kind is
                // fixed to Grooving; for the groove internal style the depth widens CW.
                WriteTurningHolder(Tool.Holder, Tool.IsLeftHandTool, Tool.Depth, Tool.HolderLength, Tool.angle, Tool.HolderHeight, "Grooving", Tool.IsLeftHandTool, Tool.InsertTipAngle, GrooveToolType, Tool.Depth, FusionToolAngle);
                PostProcessorTurning(Tool.Name, Tool.DefToolSlot, Tool.IsLeftHandTool, FusionToolAngle, IsCW, Tool.angle);
                CuttingParameters(0.01, 0.01, 1000, 0, Coolant, "Turning");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }
            // Threading tools take pitch as their main size and are written as turning threading
            // with a straight holder style unless they are internal.
            foreach (FMThreadTool Tool in Crib.ThreadingTools)
            {
                CurrentTool++;
                ProgressText.Text = "Progress: " + CurrentTool + "/" + numberOfTools;
                progressBar.Dispatcher.Invoke(new Func<double>(() => { return progressBar.Value = CurrentTool; }), System.Windows.Threading.DispatcherPriority.Background);
                string Coolant;

                if (Tool.Metric == true)
                {
                    FileUnits = "millimeters";
                }
                else
                {
                    FileUnits = "inches";
                }
                tagFMCoolantType FusionCoolant = Tool.CoolantOverride;
                GetFusionCoolant(FusionCoolant.ToString(), out Coolant);
                // Passing 0 for the B-axis angle means a neutral threading holder gets tool angle
                // 90.
                GetHolderOrientation(Tool.HolderOrientation, Tool.IsLeftHandTool, 0, out bool IsCW, out string Orientation, out string HolderType, Tool.InsertTipAngle, 0, out FusionType, out double FusionToolAngle);
                FusionType = "turning threading";
                GrooveToolType = "thread straight";
                // OD threads keep the straight style, while ID threads switch to the face style
                // and set the internal-thread flag in the insert block.
                if (Tool.Type == tagFMTurnToolType.eTTT_ODThread)
                {
                    WriteTurningTools(Tool.Name, Tool.MaxPitch, Tool.InsertTipRadius, "thread iso double", NotFirst, Tool.MaxPitch, false);
                }
                else if (Tool.Type == tagFMTurnToolType.eTTT_IDThread)
                {
                    GrooveToolType = "thread face";
                    WriteTurningTools(Tool.Name, Tool.MaxPitch, Tool.InsertTipRadius, "thread iso double", NotFirst, Tool.MaxPitch, true);
                }

                // Head length is three pitches, so pitch 1.5 gives 4.5; the pitch is also passed
                // as the insert depth that becomes the holder TP.
                WriteTurningHolder(Tool.Holder, Tool.IsLeftHandTool, Tool.MaxPitch * 3, Tool.HolderLength, 0, Tool.HolderHeight, "Threading", Tool.IsLeftHandTool, Tool.InsertTipAngle, GrooveToolType, Tool.MaxPitch, FusionToolAngle);
                PostProcessorTurning(Tool.Name, Tool.DefToolSlot, Tool.IsLeftHandTool, FusionToolAngle, IsCW, 0);
                CuttingParameters(0.01, 0.01, 1000, 0, Coolant, "Threading");
                ToolEnd(TaperedType, FusionType, FileUnits, out NotFirst);

            }

            // Closes the last tool object, then the data array, then adds the version key and
            // closes the root.
            Lines.Add("        }");
            Lines.Add("    ],");
            Lines.Add("    \"version\": 1");
            Lines.Add("}");

            // StreamWriter creates or overwrites the file, and the using block flushes and
            // releases it before the window closes.
            using (StreamWriter outputFile = new StreamWriter(OutputFilePath))
            {
                foreach (string line in Lines)
                    outputFile.WriteLine(line);
            }
            this.Close();
        }

        

    /// <summary>
    /// Maps holder orientation and hand to the values the turning writers need. When no branch
    /// matches, the defaults apply: Turning holder, turning general, angle 0 and clockwise. eTHO_EN
    /// and eTHO_ES are boring holders at 270 degrees, eTHO_WN and eTHO_WS boring at 90, the N pair
    /// turning at 180 and the S pair turning at 0. Within each pair the two orientations give
    /// opposite spin for the same hand, and a left hand flips it.
    /// </summary>
    public static void GetHolderOrientation(tagFMTurnHolderOrientation OrientationType, bool isLeftHand, double BAxisAngle, out bool IsCW, out string Orientation, out string HolderType, double InsertAngle, double ReliefAngle, out string FusionToolType, out double FusionToolAngle)
        {
            Orientation = "";
            IsCW = true;
            HolderType = "Turning";
            FusionToolType = "turning general";
            FusionToolAngle = 0;

            if (OrientationType == tagFMTurnHolderOrientation.eTHO_EN)
            {
                Orientation = "";
                HolderType = "Boring";
                FusionToolType = "turning boring";
                FusionToolAngle = 270;
                // For a right-hand tool, eTHO_EN gives counterclockwise and eTHO_ES gives
                // clockwise.
                if (isLeftHand)
                {
                    IsCW = true;
                }
                else
                {
                    IsCW = false;
                }

            }
            else if (OrientationType == tagFMTurnHolderOrientation.eTHO_ES)
            {
                Orientation = "";
                HolderType = "Boring";
                FusionToolType = "turning boring";
                FusionToolAngle = 270;
                if (isLeftHand)
                {
                    IsCW = false;
                }
                else
                {
                    IsCW = true;
                }

            }
            else if (OrientationType == tagFMTurnHolderOrientation.eTHO_NE)
            {
                // Turning orientations leave FusionToolType at its default of turning general.
                Orientation = "";
                HolderType = "Turning";
                FusionToolAngle = 180;
                if (isLeftHand)
                {
                    IsCW = false;
                }
                else
                {
                    IsCW = true;
                }
            }
            else if (OrientationType == tagFMTurnHolderOrientation.eTHO_NN)
            {
                Orientation = "";
                HolderType = "Turning";
                FusionToolAngle = 180;
                if (isLeftHand)
                {
                    IsCW = true;
                }
                else
                {
                    IsCW = false;
                }

            }
            else if (OrientationType == tagFMTurnHolderOrientation.eTHO_SE)
            {
                Orientation = "";
                HolderType = "Turning";
                FusionToolAngle = 0;
                if (isLeftHand)
                {
                    IsCW = true;
                }
                else
                {
                    IsCW = false;
                }

            }
            else if (OrientationType == tagFMTurnHolderOrientation.eTHO_SW)
            {
                Orientation = "";
                HolderType = "Turning";
                FusionToolAngle = 0;
                if (isLeftHand)
                {
                    IsCW = false;
                }
                else
                {
                    IsCW = true;
                }

            }
            else if (OrientationType == tagFMTurnHolderOrientation.eTHO_WN)
            {
                Orientation = "";
                HolderType = "Boring";
                FusionToolType = "turning boring";
                FusionToolAngle = 90;
                if (isLeftHand)
                {
                    IsCW = false;
                }
                else
                {
                    IsCW = true;
                }

            }
            else if (OrientationType == tagFMTurnHolderOrientation.eTHO_WS)
            {
                Orientation = "";
                HolderType = "Boring";
                FusionToolType = "turning boring";
                FusionToolAngle = 90;
                if (isLeftHand)
                {
                    IsCW = true;
                }
                else
                {
                    IsCW = false;
                }

            }
            else if (OrientationType == tagFMTurnHolderOrientation.eTHO_NEUTRAL)
            {
                

                // The B-axis angle tilts the neutral holder: B 0 gives 90, and B 30 gives 60.
                Orientation = "";
                HolderType = "Turning";
                FusionToolAngle = 90 - BAxisAngle;
                if (isLeftHand)
                {
                    IsCW = false;
                }
                else
                {
                    IsCW = true;
                }

            }

        }

        /// <summary>
        /// Turns the insert shape enum into the shape string written as SC; the 35, 55 and 80
        /// degree diamonds become V, D and C. Two of the results, groove square and thread iso
        /// double, are also the strings WriteTurningTools compares to choose its geometry block.
        /// Shapes not listed leave an empty string.
        /// </summary>
        public static void GetInsertShape(tagFMTurnInsertShape InsertShape, out string FusionShape)
        {
            FusionShape = "";
            if (InsertShape == tagFMTurnInsertShape.eTIS_CustomDiamond)
            {
                FusionShape = "Custom";
            }
            else if (InsertShape == tagFMTurnInsertShape.eTIS_Dia_35)
            {
                FusionShape = "V";
            }
            else if (InsertShape == tagFMTurnInsertShape.eTIS_Dia_55)
            {
                FusionShape = "D";
            }
            else if (InsertShape == tagFMTurnInsertShape.eTIS_Dia_80)
            {
                FusionShape = "C";
            }
            else if (InsertShape == tagFMTurnInsertShape.eTIS_GrooveCut)
            {
                FusionShape = "groove square";
            }
            else if (InsertShape == tagFMTurnInsertShape.eTIS_Round)
            {
                FusionShape = "R";
            }
            else if (InsertShape == tagFMTurnInsertShape.eTIS_Square)
            {
                FusionShape = "S";
            }
            else if (InsertShape == tagFMTurnInsertShape.eTIS_Thread)
            {
                FusionShape = "thread iso double";
            }
            else if (InsertShape == tagFMTurnInsertShape.eTIS_Triangle)
            {
                FusionShape = "T";
            }
            else if (InsertShape == tagFMTurnInsertShape.eTIS_Trigon)
            {
                FusionShape = "W";
            }
            
        }

        /// <summary>
        /// Appends a shaft object with one to three segments, but only when IsFormTool is true;
        /// with false it writes nothing and the tool has no shaft key. A non-zero Diameter3 selects
        /// three segments, otherwise a non-zero Height2 selects two, otherwise one. The first
        /// segment's opening brace is written before the branch, so each branch only fills and
        /// closes it. The object ends with a comma because more keys of the same tool follow.
        /// </summary>
        public static void AddShank(double Height, double Diameter, double Height2, double Diameter2, double Height3, double Diameter3, bool IsFormTool)
        {
            if (IsFormTool)
            {
                Lines.Add("            \"shaft\": {");
                Lines.Add("                \"segments\": [");
                Lines.Add("                    {");
                if (Diameter3 != 0)
                {

                    Lines.Add("                        \"height\": " + Math.Round(Height, 4) + ",");
                    Lines.Add("                        \"lower-diameter\": " + Math.Round(Diameter, 4) + ",");
                    // Lower and upper diameters are equal, which makes the first segment a
                    // cylinder; only the middle segment can change from Diameter2 to Diameter3.
                    Lines.Add("                        \"upper-diameter\": " + Math.Round(Diameter, 4));
                    Lines.Add("                    },");
                    Lines.Add("                    {");
                    Lines.Add("                        \"height\": " + Math.Round(Height2, 4) + ",");
                    Lines.Add("                        \"lower-diameter\": " + Math.Round(Diameter2, 4) + ",");
                    Lines.Add("                        \"upper-diameter\": " + Math.Round(Diameter3, 4));
                    Lines.Add("                    },");
                    Lines.Add("                    {");
                    // The third height is Height3 minus Height2; for a probe, shank length 40 and
                    // taper length 10 give 30.
                    Lines.Add("                        \"height\": " + Math.Round((Height3 - Height2), 4) + ",");
                    Lines.Add("                        \"lower-diameter\": " + Math.Round(Diameter3, 4) + ",");
                    Lines.Add("                        \"upper-diameter\": " + Math.Round(Diameter3, 4));
                    Lines.Add("                    }");
                    Lines.Add("                ],");
                    Lines.Add("                \"type\": \"shaft\"");
                    Lines.Add("            },");
                }
                else if(Height2 != 0)
                {

                    // The two-segment layout lists the Height2 part first and then the Height
                    // part, each as a plain cylinder.
                    Lines.Add("                        \"height\": " + Math.Round(Height2, 4) + ",");
                    Lines.Add("                        \"lower-diameter\": " + Math.Round(Diameter2, 4) + ",");
                    Lines.Add("                        \"upper-diameter\": " + Math.Round(Diameter2, 4));
                    Lines.Add("                    },");
                    Lines.Add("                    {");
                    Lines.Add("                        \"height\": " + Math.Round(Height, 4) + ",");
                    Lines.Add("                        \"lower-diameter\": " + Math.Round(Diameter, 4) + ",");
                    Lines.Add("                        \"upper-diameter\": " + Math.Round(Diameter, 4));
                    Lines.Add("                    }");
                    Lines.Add("                ],");
                    Lines.Add("                \"type\": \"shaft\"");
                    Lines.Add("            },");
                }
                else
                {

                    Lines.Add("                        \"height\": " + Math.Round(Height, 4) + ",");
                    Lines.Add("                        \"lower-diameter\": " + Math.Round(Diameter, 4) + ",");
                    Lines.Add("                        \"upper-diameter\": " + Math.Round(Diameter, 4));
                    Lines.Add("                    }");
                    Lines.Add("                ],");
                    Lines.Add("                \"type\": \"shaft\"");
                    Lines.Add("            },");
                }
            }
               
        }


        /// <summary>
        /// Translates a combo box display string into the coolant token written to the file.
        /// Matching is exact and case sensitive, so an empty selection or any text not in the list
        /// leaves the default, disabled.
        /// </summary>
        public static void ConvertFusionCoolanttoJson(string FusionCoolant, out string JSONCoolant)
        {
            JSONCoolant = "disabled";
            if (FusionCoolant == "Disabled")
            {
                JSONCoolant = "disabled";

            }
            else if (FusionCoolant == "Flood")
            {
                JSONCoolant = "flood";

            }
            else if (FusionCoolant == "Mist")
            {
                JSONCoolant = "mist";

            }
            else if (FusionCoolant == "Through tool")
            {
                // Through tool maps to the token tool, which WriteTool also checks to set CSP
                // true.
                JSONCoolant = "tool";

            }
            else if (FusionCoolant == "Air")
            {
                JSONCoolant = "air";

            }
            else if (FusionCoolant == "Air through tool")
            {
                JSONCoolant = "air through tool";
            }
            else if (FusionCoolant == "Suction")
            {
                JSONCoolant = "suction";
            }
            else if (FusionCoolant == "Flood and mist")
            {
                JSONCoolant = "flood mist";
            }
            else if (FusionCoolant == "Flood and through tool")
            {
                JSONCoolant = "flood tool";
            }
        }



        /// <summary>
        /// This is an instance method because it reads the combo boxes. The coolant enum name
        /// selects which combo's current text is translated; for example, eCT_Coolant3 reads
        /// FCAM_Coolant3, and if that box shows Air the result is air. Any name outside the nine
        /// listed gives disabled.
        /// </summary>
        public void GetFusionCoolant(string Coolant, out string FusionCoolant)
        {
            if (Coolant == "eCT_Mist")
            {
                ConvertFusionCoolanttoJson(FCAM_Mist.Text, out FusionCoolant);
            }
            else if (Coolant == "eCT_Flood")
            {
                ConvertFusionCoolanttoJson(FCAM_Flood.Text, out FusionCoolant);
            }
            else if (Coolant == "eCT_Coolant3")
            {
                ConvertFusionCoolanttoJson(FCAM_Coolant3.Text, out FusionCoolant);
            }
            else if (Coolant == "eCT_Coolant4")
            {
                ConvertFusionCoolanttoJson(FCAM_Coolant4.Text, out FusionCoolant);
            }
            else if (Coolant == "eCT_Coolant5")
            {
                ConvertFusionCoolanttoJson(FCAM_Coolant5.Text, out FusionCoolant);
            }
            else if (Coolant == "eCT_Coolant6")
            {
                ConvertFusionCoolanttoJson(FCAM_Coolant6.Text, out FusionCoolant);
            }
            else if (Coolant == "eCT_Coolant7")
            {
                ConvertFusionCoolanttoJson(FCAM_Coolant7.Text, out FusionCoolant);
            }
            else if (Coolant == "eCT_Coolant8")
            {
                ConvertFusionCoolanttoJson(FCAM_Coolant8.Text, out FusionCoolant);
            }
            else if (Coolant == "eCT_Coolant9")
            {
                ConvertFusionCoolanttoJson(FCAM_Coolant9.Text, out FusionCoolant);
            }
            else
            {
                FusionCoolant = "disabled";
            }
        }

        /// <summary>
        /// Opens a turning tool object. It closes the previous object when NotFirst is set, then
        /// writes material, description, a geometry block whose layout depends on Insert_Shape, and
        /// a fresh GUID. The object is left open for the holder, post-process, preset and end
        /// writers.
        /// </summary>
        public static void WriteTurningTools(string ToolName, double Inscribe_Circle, double Corner_Radius, string Insert_Shape, bool NotFirst, double CutDepth, bool InternalThread)
        {

            string guid = Guid.NewGuid().ToString();
            // Double quotes are removed from the name so that it cannot end the JSON string early.
            ToolName = ToolName.Replace("\"", "");
            if (NotFirst)
            {
                // The previous tool object is closed here, because ToolEnd leaves it open.
                Lines.Add("        },");
            }
            Lines.Add("        {");
            Lines.Add("            \"BMC\": \"carbide\",");
            Lines.Add("            \"description\": \"" + ToolName + "\",");
            Lines.Add("            \"geometry\": {");

            // Groove inserts write the cut depth as both LH and OAL, and the passed width as both
            // groove width and insert width.
            if (Insert_Shape == "groove square")
            {
                Lines.Add("                \"LH\": " + Math.Round(CutDepth, 4) + ",");
                Lines.Add("                \"OAL\": " + Math.Round(CutDepth, 4) + ",");
                Lines.Add("                \"RE\": " + Math.Round(Corner_Radius, 4) + ",");
                Lines.Add("                \"S\": 0.25,");
                Lines.Add("                \"SC\": \"" + Insert_Shape + "\",");
                Lines.Add("                \"SCTY\": \"T\",");
                Lines.Add("                \"TC\": \"M\",");
                Lines.Add("                \"tool_grooveWidth\": " + Math.Round(Inscribe_Circle, 4) + ",");
                Lines.Add("                \"tool_insertWidth\": " + Math.Round(Inscribe_Circle, 4));
            }
            else if (Insert_Shape == "thread iso double")
            {
                // Thread inserts are sized from the pitch: OAL is twice CutDepth, so pitch 1.5
                // gives 3, and the width slot carries the pitch too.
                Lines.Add("                \"OAL\": " + Math.Round(CutDepth*2, 4) + ",");
                Lines.Add("                \"S\": 0.25,");
                Lines.Add("                \"SC\": \"" + Insert_Shape + "\",");
                Lines.Add("                \"SCTY\": \"T\",");
                Lines.Add("                \"TC\": \"M\",");
                Lines.Add("                \"tool_insertWidth\": " + Math.Round(Inscribe_Circle, 4) + ",");
                if (InternalThread)
                {
                    Lines.Add("                \"tool_internalThread\": true");
                }
                else
                {
                    Lines.Add("                \"tool_internalThread\": false");
                }

            }

            else
            {
                // Other inserts write the width value as the inscribed circle diameter INSD and
                // keep the corner radius as RE.
                Lines.Add("                \"INSD\": " + Math.Round(Inscribe_Circle, 4) + ",");
                Lines.Add("                \"RA\": 0,");
                Lines.Add("                \"RE\": " + Math.Round(Corner_Radius, 4) + ",");
                Lines.Add("                \"S\": 0.25,");
                Lines.Add("                \"SC\": \"" + Insert_Shape + "\",");
                Lines.Add("                \"SCTY\": \"T\",");
                Lines.Add("                \"TC\": \"M\"");
            }
            Lines.Add("            },");
            // A new GUID is generated on each call, so exporting the same crib twice yields
            // different ids; the braces around it are added here.
            Lines.Add("            \"guid\": \"{" + guid + "}\",");
        }

        /// <summary>
        /// Opens a milling-style tool object and writes its geometry block. The key order is fixed,
        /// and every value line ends in a comma except the last, tip-offset, so any key added must
        /// keep that pattern. Lengths and diameters are rounded to four places, while NOF and NT
        /// are written as given.
        /// </summary>
        public static void WriteTool(string ToolName, string Coolant, double ToolDiameter, double BodyLength, double FluteLength, double NumberOfFlutes, double NumberOfTeeth, double OverallLength, double CornerRadius, double ShaftDiameter, double DrillTipAngle, double TaperAngle, double Pitch, double ShoulderLength, double ThreadAngle, double TipDiameter, bool NotFirst, bool IsFormTool, FMGeoms ToolProfile, string ToolType)
        {
            string guid = Guid.NewGuid().ToString();
            ToolName = ToolName.Replace("\"", "");
            if (NotFirst)
            {
                // Same closing rule as in WriteTurningTools: the previous object is closed here
                // rather than by ToolEnd.
                Lines.Add("        },");
            }
            Lines.Add("        {");
            Lines.Add("            \"BMC\": \"carbide\",");
            Lines.Add("            \"GRADE\": \"Mill Generic\",");
            Lines.Add("            \"description\": \"" + ToolName + "\",");
            Lines.Add("            \"geometry\": {");
            // CSP is true only for the token tool, that is the Through tool choice; the flood tool
            // token of Flood and through tool gives false.
            if (Coolant == "tool")
            {
                Lines.Add("                \"CSP\": true,");
            } 
            else
            {
                Lines.Add("                \"CSP\": false,");
            }
            Lines.Add("                \"DC\": " + Math.Round(ToolDiameter, 4) + ",");
            Lines.Add("                \"HAND\": true,");
            Lines.Add("                \"LB\": " + Math.Round(BodyLength, 4) + ",");
            Lines.Add("                \"LCF\": " + Math.Round(FluteLength, 4) + ",");
            Lines.Add("                \"NOF\": " + NumberOfFlutes + ",");
            Lines.Add("                \"NT\": " + NumberOfTeeth + ",");
            // OAL is the larger of body length and overall length, so body 60 with overall 50
            // writes 60.
            if (BodyLength > OverallLength)
            {               
                Lines.Add("                \"OAL\": " + Math.Round(BodyLength, 4) + ",");
            }
            else
            {
                Lines.Add("                \"OAL\": " + Math.Round(OverallLength, 4) + ",");
            }           
            Lines.Add("                \"RE\": " + Math.Round(CornerRadius, 4) + ",");
            Lines.Add("                \"SFDM\": " + Math.Round(ShaftDiameter, 4) + ",");
            Lines.Add("                \"SIG\": " + Math.Round(DrillTipAngle, 4) + ",");
            Lines.Add("                \"TA\": " + Math.Round(TaperAngle, 4) + ",");
            Lines.Add("                \"TP\": " + Math.Round(Pitch, 4) + ",");
            // Form tools insert their profile array here, between TP and shoulder-length, using
            // body length and shaft diameter to close the profile.
            if (IsFormTool)
            {
                ExtractFormToolSegment(ToolProfile, BodyLength, ShaftDiameter);
            }
            Lines.Add("                \"shoulder-length\": " + Math.Round(ShoulderLength, 4) + ",");
            Lines.Add("                \"thread-profile-angle\": " + Math.Round(ThreadAngle, 4) + ",");
            // tip-diameter depends on the type. It is 0 for spot drills, the flute length value
            // for center drills, the passed tip diameter for countersinks and chamfer mills, and
            // the cutting diameter otherwise.
            if (ToolType == "spot drill")
            {
                Lines.Add("                \"tip-diameter\": 0,");
            }
            else if(ToolType == "center drill")
            {
                Lines.Add("                \"tip-diameter\": " + Math.Round(FluteLength, 4) + ",");
            }
            else if(ToolType == "counter sink" || ToolType == "chamfer mill")
            {
                Lines.Add("                \"tip-diameter\": " + Math.Round(TipDiameter, 4) + ",");
            }
            else
            {
                Lines.Add("                \"tip-diameter\": " + Math.Round(ToolDiameter, 4) + ",");
            }
            // Only center drills get a non-zero tip length, which again comes from the flute
            // length value.
            if(ToolType == "center drill")
            {
                Lines.Add("                \"tip-length\": " + Math.Round(FluteLength, 4) + ",");
            }
            else
            {
                Lines.Add("                \"tip-length\": 0,");
            }
            Lines.Add("                \"tip-offset\": 0");
            Lines.Add("            },");
            // The line ends with a comma because the holder object follows in the same tool.
            Lines.Add("            \"guid\": \"{" + guid + "}\",");
        }

        /// <summary>
        /// Writes the start-values block with a single preset named Default Preset. Turning writes
        /// feed per rev and surface speed with constant surface speed on. Threading writes only the
        /// spindle speed. Any other type writes a milling preset with a spindle speed and feed
        /// rates derived from the inputs.
        /// </summary>
        public static void CuttingParameters(double FeedPerRev, double FeedPerTooth, double Speed, double ToolDiameter, string Coolant, string ToolType)
        {
            string guid = Guid.NewGuid().ToString();
            Lines.Add("            \"start-values\": {");
            Lines.Add("                \"presets\": [");
            Lines.Add("                    {");

            if (ToolType == "Turning")
            {
                // f_n is written unrounded, while its lead-in and lead-out copies are rounded to
                // two places.
                Lines.Add("                        \"f_n\": " + FeedPerRev + ",");
                Lines.Add("                        \"f_n_leadIn\": " + Math.Round(FeedPerRev, 2) + ",");
                Lines.Add("                        \"f_n_leadOut\": " + Math.Round(FeedPerRev, 2) + ",");
                Lines.Add("                        \"name\": \"Default Preset\",");
                Lines.Add("                        \"tool-coolant\": \""+Coolant+"\",");
                Lines.Add("                        \"use-constant-surface-speed\": true,");
                Lines.Add("                        \"use-feed-per-revolution\": true,");
                Lines.Add("                        \"v_c\": " + Math.Round(Speed, 1));
            }
            else if (ToolType == "Threading")
            {
                Lines.Add("                        \"n\": " + Math.Round(Speed, 1) + ",");
                Lines.Add("                        \"name\": \"Default Preset\",");
                Lines.Add("                        \"tool-coolant\": \"" + Coolant + "\"");
            }
            else
            {
                Lines.Add("                        \"description\": null,");
                Lines.Add("                        \"f_n\": " + FeedPerRev + ",");
                Lines.Add("                        \"f_z\": " + FeedPerTooth + ",");
                // Spindle speed is 12 * Speed / (pi * diameter), rounded to a whole number: speed
                // 1000 and diameter 0.5 give 12000 / 1.5708 = 7639.
                Lines.Add("                        \"n\": " + Math.Round(((12 * Speed) / (3.1415927 * ToolDiameter)), 0) + ",");
                Lines.Add("                        \"n_ramp\": " + Math.Round(((12 * Speed) / (3.1415927 * ToolDiameter)), 0) + ",");
                Lines.Add("                        \"name\": \"Default Preset\",");
                Lines.Add("                        \"tool-coolant\": \"" + Coolant + "\",");
                Lines.Add("                        \"use-stepdown\": false,");
                Lines.Add("                        \"use-stepover\": false,");
                Lines.Add("                        \"v_c\": " + Math.Round(Speed, 1) + ",");
                // Every feed rate is FeedPerRev times the unrounded spindle speed: 0.01 * 7639.44
                // = 76.39, the same value for cutting, lead-in, lead-out, plunge, ramp and
                // retract.
                Lines.Add("                        \"v_f\": " + Math.Round((FeedPerRev * (12 * Speed) / (3.1415927 * ToolDiameter)), 2) + ",");
                Lines.Add("                        \"v_f_leadIn\": " + Math.Round((FeedPerRev * (12 * Speed) / (3.1415927 * ToolDiameter)), 2) + ",");
                Lines.Add("                        \"v_f_leadOut\": " + Math.Round((FeedPerRev * (12 * Speed) / (3.1415927 * ToolDiameter)), 2) + ",");
                Lines.Add("                        \"v_f_plunge\": " + Math.Round((FeedPerRev * (12 * Speed) / (3.1415927 * ToolDiameter)), 2) + ",");
                Lines.Add("                        \"v_f_ramp\": " + Math.Round((FeedPerRev * (12 * Speed) / (3.1415927 * ToolDiameter)), 2) + ",");
                Lines.Add("                        \"v_f_retract\": " + Math.Round((FeedPerRev * (12 * Speed) / (3.1415927 * ToolDiameter)), 2));
            }

            // Closes the preset, the array and start-values, leaving a comma for the keys ToolEnd
            // adds.
            Lines.Add("                    }");
            Lines.Add("                ]");
            Lines.Add("            },");
        }

        /// <summary>
        /// Writes the last keys of a tool object, type, unit and vendor, with tapered-type first
        /// when a non-empty value is given. The object itself stays open; setting NotFirst makes
        /// the next WriteTool or WriteTurningTools close it, and Export_Click closes the final one.
        /// </summary>
        public static void ToolEnd(string TaperedType, string FusionToolType, string FileUnits, out bool NotFirst)
        {

            if (TaperedType != "")
            {
                Lines.Add("            \"tapered-type\": \"" + TaperedType + "\",");
            }

            Lines.Add("            \"type\": \"" + FusionToolType + "\",");
            Lines.Add("            \"unit\": \"" + FileUnits + "\",");
            // vendor is the last key of the object, so it has no trailing comma.
            Lines.Add("            \"vendor\": \"\"");
            NotFirst = true;
        }

        /// <summary>
        /// Writes the post-process, product and setup keys for a lathe tool. The tool number comes
        /// from the default slot and goes through double formatting, so slot 5 appears as 5. HAND
        /// follows the IsCW value from GetHolderOrientation, and a negative relief angle selects
        /// tip compensation instead of tip tangent.
        /// </summary>
        public static void PostProcessorTurning(string ToolName, double ToolNumber, bool Hand, double FusionToolAngle, bool IsCW, double Angle)
        {
            ToolName = ToolName.Replace("\"", "");
            Lines.Add("            \"post-process\": {");
            Lines.Add("                \"break-control\": false,");
            Lines.Add("                \"comment\": \"" + ToolName + "\",");
            Lines.Add("                \"compensation-offset\": 1,");
            Lines.Add("                \"manual-tool-change\": false,");
            Lines.Add("                \"number\": " + ToolNumber + ",");
            Lines.Add("                \"turret\": 0");
            Lines.Add("            },");
            Lines.Add("            \"product-id\": \"" + ToolName + "\",");
            Lines.Add("            \"product-link\": \"\",");

            Lines.Add("            \"setup\": {");
            if (IsCW)
            {
                Lines.Add("                \"HAND\": true,");
            }
            else
            {
                Lines.Add("                \"HAND\": false,");
            }
            // The angle is the value GetHolderOrientation mapped, for example 270 for eTHO_EN.
            Lines.Add("                \"angle\": " + FusionToolAngle + ",");
            if (Angle < 0)
            {
                Lines.Add("                \"compensation\": \"tip\"");
            }
            else
            {
                Lines.Add("                \"compensation\": \"tip tangent\"");
            }
            Lines.Add("            },");
        }

        /// <summary>
        /// Milling counterpart of PostProcessorTurning: fixed diameter and length offsets of 1,
        /// live tooling on, and the name used as both comment and product id after quotes are
        /// removed.
        /// </summary>
        public static void PostProcessor(string ToolName, double ToolNumber)
        {
            ToolName = ToolName.Replace("\"", "");
            Lines.Add("            \"post-process\": {");
            Lines.Add("                \"break-control\": false,");
            Lines.Add("                \"comment\": \"" + ToolName + "\",");
            Lines.Add("                \"diameter-offset\": 1,");
            Lines.Add("                \"length-offset\": 1,");
            Lines.Add("                \"live\": true,");
            Lines.Add("                \"manual-tool-change\": false,");
            Lines.Add("                \"number\": " + ToolNumber + ",");
            Lines.Add("                \"turret\": 0");
            Lines.Add("            },");
            Lines.Add("            \"product-id\": \"" + ToolName + "\",");
            Lines.Add("            \"product-link\": \"\",");
        }

        /// <summary>
        /// Turns the holder STL at SavePath into a sampled outline. The STL is imported, revolved
        /// into a profile curve at the given tolerance, and the imported model is deleted. The
        /// profile is then sampled at the same tolerance and deleted as well, so the document is
        /// empty again for the next tool. The result is two parallel lists, diameters and heights,
        /// in curve order; a smaller tolerance gives more points and so more holder segments.
        /// </summary>
        public static void ConvertHolderToPoints(string HolderName, FMToolCrib Crib, out List<double> X_Coordinates, out List<double> Z_Coordinates, double Tol)
        {
            FMModel m = null;
            FMCurve curve2 = null;

            X_Coordinates = new List<double>();
            Z_Coordinates = new List<double>();
            // The holder STL saved just before this call is imported into the document. Item(1) is
            // taken to be that import, which holds only because Export_Click refuses documents
            // that already contain a model.
            Doc.SilentImport(SavePath);

            m = (FMModel)Doc.Models.Item(1);



            // The revolved profile is built from the imported model before that model is deleted
            // on the next line.
            curve2 = Doc.curves.AddRevolvedProfile(m, Tol, Tol);

            // Deleting the model right after use keeps Item(1) pointing at the next tool's import.
            m.Delete();
            foreach (FMGPoint curve in curve2.MakeTempCurve().PointsOnCurve(Tol))
            {
                curve.GetLocation(out double px1, out double py1, out double pz1);
                // x is treated as a radius and doubled, so a point 15 from the axis becomes
                // diameter 30 in the holder segments.
                X_Coordinates.Add(px1 * 2);
                Z_Coordinates.Add(pz1);
            }
            // The profile curve is removed too, so the holder leaves nothing behind in the
            // document.
            curve2.Delete();
        }

        /// <summary>
        /// Writes the profile array of a form tool as a chain of end points in x and z. The chain
        /// starts at (0,0) and adds the end of each line and arc in collection order. It then adds
        /// a point at the shaft radius level with the last end z, and one at the shaft radius and
        /// the body length. Pieces that are neither lines nor circles are skipped, and with no
        /// pieces the last z stays 0.
        /// </summary>
        public static void ExtractFormToolSegment(FMGeoms crv_pieces, double BodyLength, double ShaftDiameter)
        {
            FMGeom crv_piece;
            double startx = 0;
            double starty = 0;
            double startz = 0;
            double endx = 0;
            double endy = 0;
            double endz = 0;
            double cx = 0;
            double cy = 0;
            double cz = 0;
            bool b;
            Lines.Add("                \"profile\": [");
            Lines.Add("                    {");
            Lines.Add("                        \"end\": [");
            Lines.Add("                            0,");
            Lines.Add("                            0");
            Lines.Add("                        ]");
            Lines.Add("                    },");
            // The collection is indexed from 1, matching the Item(1) calls elsewhere.
            for (int i = 1; i <= crv_pieces.Count; i++)
            {
                crv_piece = crv_pieces.Item(i);
                // Only the end point is written; the start is implied by the previous entry in the
                // chain.
                if (IsLine(crv_piece))
                {
                    ((FMGLine)crv_piece).GetEndpoints(out startx, out starty, out startz, out endx, out endy, out endz, out b, out b);
                    Lines.Add("                    {");
                    Lines.Add("                        \"end\": [");
                    Lines.Add("                            " + Math.Round(endx, 4) + ",");
                    Lines.Add("                            " + Math.Round(endz, 4));
                    Lines.Add("                        ]");
                    Lines.Add("                    },");
                }
                else if (IsCircle(crv_piece))
                {
                    FMGCircle myCirc = ((FMGCircle)crv_piece);
                    myCirc.GetEndpoints(out startx, out starty, out startz, out endx, out endy, out endz, out b);
                    myCirc.GetCenter(out cx, out cy, out cz);

                    Lines.Add("                    {");
                    Lines.Add("                        \"arc\": true,");
                    // The sign of the cross product of the start and end vectors about the centre
                    // sets the direction. With centre (0,0), start (1,0) and end (0,1): 0*0 - 1*1
                    // = -1, which is not positive, so ccw is true.
                    if((((startz - cz) * (endx - cx)) - ((startx - cx) * (endz - cz))) > 0)
                    {
                        Lines.Add("                        \"ccw\": false,");
                    }
                    else
                    {
                        Lines.Add("                        \"ccw\": true,");
                    }
                    Lines.Add("                        \"center\": [");
                    Lines.Add("                            " + Math.Round(cx, 4) + ",");
                    Lines.Add("                            " + Math.Round(cz, 4));
                    Lines.Add("                        ],");
                    Lines.Add("                        \"end\": [");
                    Lines.Add("                            " + Math.Round(endx, 4) + ",");
                    Lines.Add("                            " + Math.Round(endz, 4));
                    Lines.Add("                        ]");
                    Lines.Add("                    },");
                }
            }
            Lines.Add("                    {");
            Lines.Add("                        \"end\": [");
            // The closing points run out to the shaft radius, with diameter 8 giving 4, at the
            // last z, then up to the body length.
            Lines.Add("                            " + Math.Round(ShaftDiameter/2, 4) + ",");
            Lines.Add("                            " + Math.Round(endz, 4));
            Lines.Add("                        ]");
            Lines.Add("                    },");
            Lines.Add("                    {");
            Lines.Add("                        \"end\": [");
            Lines.Add("                            " + Math.Round(ShaftDiameter / 2, 4) + ",");
            Lines.Add("                            " + Math.Round(BodyLength, 4));
            Lines.Add("                        ]");
            Lines.Add("                    }");
            Lines.Add("                ],");
        }

        /// <summary>
        /// Type test by cast: a geom that is not a line makes the cast throw, and the catch turns
        /// that into false.
        /// </summary>
        private static bool IsLine(FMGeom geom)
        {
            try
            {
                FMGLine line = (FMGLine)geom;
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Same cast-and-catch test for arcs; the caller tries it only after the line test fails,
        /// so a piece takes one branch at most.
        /// </summary>
        private static bool IsCircle(FMGeom geom)
        {
            try
            {
                FMGCircle circ = (FMGCircle)geom;
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Writes the holder object of a lathe tool from dimensions rather than from geometry. HAND
        /// is L or R from IsLeftHand, and CW, THSC, W and the angle keys depend on HolderType and
        /// GrooveToolType.
        /// </summary>
        public static void WriteTurningHolder(string HolderName, bool IsLeftHand, double Head_Length, double Overall_Length, double Relief_Angle, double Shank_Width, string HolderType, bool CCW, double InsertAngle, string GrooveToolType, double InsertDepth, double FusionToolAngle)
        {
            string LeftRight;
            if (IsLeftHand)
            {
                LeftRight = "L";
            }
            else
            {
                LeftRight = "R";
            }

            Lines.Add("            \"holder\": {");

            // CW rules: internal grooving holders get half the shank width plus the insert depth,
            // so 20 and 3 give 13. Threading holders get CW only at tool angle 90 or 270.
            // Otherwise a negative relief angle gives half the shank width and any other angle
            // gives 1.2 times it, so width 20 gives 10 or 24.
            if(GrooveToolType == "groove internal")
            {
                Lines.Add("                \"CW\": " + Math.Round((Shank_Width / 2) + InsertDepth, 4) + ",");
            }
            else if (HolderType != "Threading" || (HolderType == "Threading" && (FusionToolAngle == 90 || FusionToolAngle == 270)))
            {
                if (Relief_Angle < 0)
                {
                    Lines.Add("                \"CW\": " + Math.Round(Shank_Width / 2, 4) + ",");
                }
                else
                {
                    Lines.Add("                \"CW\": " + Math.Round(Shank_Width * 1.2, 4) + ",");
                }
            }
            Lines.Add("                \"H\": " + Math.Round(Shank_Width, 4) + ",");
            Lines.Add("                \"HAND\": \"" + LeftRight + "\",");
            Lines.Add("                \"LH\": " + Math.Round(Head_Length, 4) + ",");
            Lines.Add("                \"MTP\": \"D\",");
            Lines.Add("                \"OAL\": " + Math.Round(Overall_Length, 4) + ",");

            // Grooving and threading holders write the passed style string as THSC and W
            // unrounded; threading also writes the insert depth, the pitch, as TP.
            if (HolderType == "Grooving")
            {               
                Lines.Add("                \"THSC\": \""+ GrooveToolType + "\",");
                Lines.Add("                \"W\": " + Shank_Width + ",");

            }
            else if (HolderType == "Threading")
            {
                Lines.Add("                \"THSC\": \"" + GrooveToolType + "\",");
                Lines.Add("                \"TP\": " + (InsertDepth) + ",");
                Lines.Add("                \"W\": " + Shank_Width + ",");
            }
            else
            {
                Lines.Add("                \"THSC\": \"custom\",");
                Lines.Add("                \"W\": " + Math.Round(Shank_Width, 4) + ",");
            }
            // Boring and plain turning holders write the relief angle as the leading angle and
            // relief - 90 + insert angle as the trailing angle, so 95 and 80 give 85. Boring
            // holders are also marked round-shank.
            if (HolderType == "Boring")
            {
                Lines.Add("                \"tool_leadingAngle\": " + Math.Round(Relief_Angle, 4) + ",");
                Lines.Add("                \"tool_roundShank\": true,");
                Lines.Add("                \"tool_trailingAngle\": " + Math.Round(Relief_Angle - 90 + InsertAngle, 4));
            }
            else if(HolderType == "Grooving" || HolderType == "Threading")
            {
                // Grooving and threading holders at tool angle 90 or 270 are marked round-shank,
                // and all others square.
                if (FusionToolAngle == 90 || FusionToolAngle == 270)
                {
                    Lines.Add("                \"tool_roundShank\": true");
                }
                else
                {
                    Lines.Add("                \"tool_roundShank\": false");
                }
            }
            else
            {
                Lines.Add("                \"tool_leadingAngle\": " + Math.Round(Relief_Angle, 4) + ",");
                Lines.Add("                \"tool_roundShank\": false,");
                Lines.Add("                \"tool_trailingAngle\": " + Math.Round(Relief_Angle - 90 + InsertAngle, 4));
            }
            Lines.Add("            },");
        }

        /// <summary>
        /// Turns the sampled holder outline into JSON segments. The first point seeds the previous
        /// diameter and height. Each later point that rises above the previous height closes the
        /// open segment and opens a new one, with the rise as height, the previous diameter as
        /// lower and the current diameter as upper. A point at the same height only updates the
        /// diameter. For example, (20,0),(20,10),(30,10),(30,25) give a segment 10 high from 20 to
        /// 20 and one 15 high from 30 to 30.
        /// </summary>
        public static void WriteHolder(string HolderName, List<double> X_Coordinates, List<double> Z_Coordinates, bool isFormTool, double Length, double Overhang, string ToolUnits, out double LastZpos)
        {

            double LastDiameter = 0;
            double LastHeight = 0;
            double CurrentHeight;
            bool InSegment = false;
            LastZpos = 0;
            HolderName = HolderName.Replace("\"", "");
            Lines.Add("            \"holder\": {");
            Lines.Add("                \"description\": \"" + HolderName + "\",");
            Lines.Add("                \"guid\": \"\",");
            Lines.Add("                \"product-id\": \"" + HolderName + "\",");
            Lines.Add("                \"product-link\": \"\",");
            Lines.Add("                \"segments\": [");
            int i = 0;
            foreach (double x in X_Coordinates)
            {
                CurrentHeight = Z_Coordinates[i];
                // The seed test runs on every point, so leading points at diameter 0 and height 0
                // keep reseeding until a non-zero one arrives.
                if (LastDiameter == 0 && LastHeight == 0)
                {

                    // In profile mode the seed point is written as a profile end point, shifted up
                    // by Length.
                    if (isFormTool)
                    {
                        
                        Lines.Add("                    {");
                        Lines.Add("                        \"end\": [");
                        Lines.Add("                            " + Math.Round(x, 6) + ",");
                        CurrentHeight = CurrentHeight + Length;
                        Lines.Add("                            " + Math.Round(CurrentHeight, 6));
                        Lines.Add("                        ]");
                        Lines.Add("                    },");
                    }
                    LastDiameter = x;
                    LastHeight = CurrentHeight;
           
                    
                    
                    
                }
                else
                {
                    double ht = CurrentHeight - LastHeight;
                    // Rounding to five places discards rises smaller than about 0.000005, so
                    // sampling noise does not produce hair-thin segments.
                    if (Math.Round(ht, 5) > 0)
                    {
                        // A segment is left open after it is written, so the next accepted point
                        // or the lines after the loop can close it.
                        if (InSegment)
                        {
                            Lines.Add("                    },");
                        }
                        if (isFormTool)
                        {
                            // Profile points are shifted by Length until they would reach
                            // Overhang. The first point that would is clamped to Overhang, a
                            // closing point on the axis is added, and the loop stops.
                            if ((CurrentHeight + Length) < Overhang)
                            {
                                Lines.Add("                    {");
                                Lines.Add("                        \"end\": [");
                                Lines.Add("                            " + Math.Round(x, 6) + ",");
                                CurrentHeight = CurrentHeight + Length;
                                Lines.Add("                            " + Math.Round(CurrentHeight, 6));
                                Lines.Add("                        ]");
                                Lines.Add("                    },");
                                LastZpos = CurrentHeight;
                            }
                            else
                            {
                                Lines.Add("                    {");
                                Lines.Add("                        \"end\": [");
                                Lines.Add("                            " + Math.Round(x, 6) + ",");
                                Lines.Add("                            " + Math.Round(Overhang, 6));
                                Lines.Add("                        ]");
                                Lines.Add("                    },");
                                Lines.Add("                    {");
                                Lines.Add("                        \"end\": [");
                                Lines.Add("                            0,");
                                Lines.Add("                            " + Math.Round(Overhang, 6));
                                Lines.Add("                        ]");
                                LastZpos = Overhang;
                                break;


                            }                       
                        }
                        else
                        {
                            // Segment heights and diameters are rounded to six places; the closing
                            // brace comes from the next segment or from the lines after the loop.
                            Lines.Add("                    {");
                            Lines.Add("                        \"height\": " + Math.Round(ht, 6) + ",");
                            Lines.Add("                        \"lower-diameter\": " + Math.Round(LastDiameter, 6) + ",");
                            Lines.Add("                        \"upper-diameter\": " + Math.Round(x, 6));
                            InSegment = true;
                        }


                    }
                    // Diameter and height move forward even when no segment is written, so a flat
                    // step sets the lower diameter of the next segment.
                    LastDiameter = x;
                    LastHeight = CurrentHeight;

                }

                i++;
                
            }
            // Closes the last open segment, the array and the holder, with a trailing comma for
            // the post-process keys that follow.
            Lines.Add("                    }");
            Lines.Add("                ],");
            Lines.Add("                \"type\": \"holder\",");
            Lines.Add("                \"unit\": \"" + ToolUnits + "\",");
            Lines.Add("                \"vendor\": \"\"");
            Lines.Add("            },");
        }

        /// <summary>
        /// Lets the user pick the output file with the Windows Forms save dialog. The filter lists
        /// only .json files, and the name the dialog holds when it closes goes into OutputPath for
        /// Export_Click to read.
        /// </summary>
        private void Browse_Click(object sender, RoutedEventArgs e)
        {
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.FileName = "FeatureCAM_Tools";
            dlg.Filter = "(*.json)|*.json";
            dlg.ShowDialog();
            String sFilename = dlg.FileName;
            OutputPath.Text = sFilename;
        }

        /// <summary>
        /// Local-file mode enables the path box, its label and the browse button.
        /// </summary>
        private void ExportLocal_Checked(object sender, RoutedEventArgs e)
        {
            ExportFileStr.IsEnabled = true;
            OutputPath.IsEnabled = true;
            Browse.IsEnabled = true;
        }

        /// <summary>
        /// Library-folder mode disables them, since Export_Click builds that path itself.
        /// </summary>
        private void ExportToFusion_Checked(object sender, RoutedEventArgs e)
        {
            ExportFileStr.IsEnabled = false;
            OutputPath.IsEnabled = false;
            Browse.IsEnabled = false;
        }

        /// <summary>
        /// Closes the window and then ends the whole process with exit code 0.
        /// </summary>
        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
            Environment.Exit(0);
        }
    }
}
