// Stand-in of the running CAM host (there is no COM here): an application with one document that
// holds operations, a selection of operations, document and per-operation attributes keyed by
// (attribute, sub-id), the stock box, the solids imported from files, and command bars that record
// the buttons. MakeRunning registers it (and the
// add-in object) under their ProgIds in the domain's data, where 001 looks when the running-object
// table is not to be had. Members no job calls throw NotImplementedException.
using System;
using System.Collections.Generic;
using System.IO;

namespace FeatureCAM
{
    [System.Runtime.InteropServices.ProgId("FeatureCAM.Application")]
    public class StandInApplication : Application
    {
        public readonly StandInDocument Document = new StandInDocument();
        public readonly StandInCmdBars Bars = new StandInCmdBars();

        public void MakeRunning()
        {
            AppDomain.CurrentDomain.SetData("FeatureCAM.Application", this);
            AppDomain.CurrentDomain.SetData("FeatureCAM.FMDllAddIn", new StandInAddIn());
        }

        public string path { get; } = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FeatureCAM.exe");
        public string Name => "FeatureCAM";
        public FMDocument ActiveDocument => Document;
        IMFGDocument IApplication.ActiveDocument => Document;
        public FMCmdBars CommandBars => Bars;
        public void AnalyticsAddin(string addin_name) { }
        public string Version => throw new NotImplementedException();
        public tagFMUIType InterfaceFlags { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public tagFMUIType DongleFlags => throw new NotImplementedException();
        public void GetTurnTurretInfo(tagFMTurretType turret, out bool available, out tagFMTurretIDType turret_id, out bool access_main, out bool access_sub, out bool live_tools, out bool baxis_tools) => throw new NotImplementedException();
        public FMPostOptionsMill PostOptionsMill => throw new NotImplementedException();
        public FMPostOptionsTurn PostOptionsTurn => throw new NotImplementedException();
        public FMPostOptionsWire PostOptionsWire => throw new NotImplementedException();
        public tagFMTurningInputMode TurningInputMode => throw new NotImplementedException();
        public string CurrentLanguage => throw new NotImplementedException();
    }

    public class StandInAddIn : FMDllAddIn { }

    public class StandInCmdBars : FMCmdBars
    {
        public readonly List<(string Bar, string Name)> Buttons = new List<(string, string)>();
        public void CreateButton(string bar_name, string button_name, tagFMMacroButtonFaceId face_id) => Buttons.Add((bar_name, button_name));
        public void CreateCustomButton(string bar_name, string button_name, string small_icon, string large_icon) => Buttons.Add((bar_name, button_name));
        public void DeleteButton(string bar_name, string button_name) => Buttons.Remove((bar_name, button_name));
    }

    /// <summary>A 1-based collection, as the host's are; Item also takes a name.</summary>
    public class StandInCollection<T> : List<T> where T : class
    {
        public T Item(object index) => index is string name
            ? Find(x => ((dynamic)x).Name == name)
            : this[Convert.ToInt32(index) - 1];
    }
    public class StandInOperations : StandInCollection<FMOperation>, FMOperations { }

    /// <summary>Attributes keyed by (attribute, sub-id); a reset removes the value.</summary>
    public class StandInAttributes : Dictionary<(tagFMAttributeId, string), object>
    {
        // A sub-id left out through an [Optional] parameter arrives as Missing: the same as none.
        private static string SubKey(object sub_id) => sub_id is System.Reflection.Missing ? "" : Convert.ToString(sub_id);
        public object Get(tagFMAttributeId attr_id, object sub_id) => TryGetValue((attr_id, SubKey(sub_id)), out var v) ? v : null;
        public void Set(tagFMAttributeId attr_id, object sub_id, object newVal, bool reset)
        {
            if (reset) Remove((attr_id, SubKey(sub_id)));
            else this[(attr_id, SubKey(sub_id))] = newVal;
        }
    }

    public partial class StandInDocument : FMDocument
    {
        public readonly StandInOperations AllOperations = new StandInOperations();
        public readonly StandInOperations Selection = new StandInOperations();
        public readonly StandInAttributes Attributes = new StandInAttributes();
        public readonly StandInSolids SolidFiles = new StandInSolids();
        public readonly StandInStock StockBox = new StandInStock();
        public int Invalidations;

        public StandInOperation AddOperation(string name, bool selected = false)
        {
            var op = new StandInOperation(this, name);
            AllOperations.Add(op);
            if (selected) Selection.Add(op);
            return op;
        }

        public string Name { get; set; } = "Part1";
        public FMOperations Operations => AllOperations;
        public FMOperations SelectedOperations => Selection;
        public dynamic this[tagFMAttributeId attr_id, object sub_id = null] => Attributes.Get(attr_id, sub_id);
        /// <summary>
        /// The invalidate_toolpaths argument is ignored and Invalidations is not raised, so
        /// toolpath invalidation shows up here only through InvalidateAll. The host can invalidate
        /// toolpaths as part of the change when asked.
        /// </summary>
        public void SetAttribute(tagFMAttributeId attr_id, object sub_id = null, object newVal = null, bool reset = false, object invalidate_toolpaths = null) => Attributes.Set(attr_id, sub_id, newVal, reset);
        /// <summary>
        /// Only counts the calls and changes nothing else in the document, whereas the host marks
        /// the document's toolpaths out of date.
        /// </summary>
        public void InvalidateAll() => Invalidations++;

        public string path => throw new NotImplementedException();
        public FMToolCribs ToolCribs => throw new NotImplementedException();
        public string PartName { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public FMToolCrib get_ActiveToolCrib() => throw new NotImplementedException();
        public void set_ActiveToolCrib(string RHS) => throw new NotImplementedException();
        public void SimToolpath(bool Show = true) => throw new NotImplementedException();
        public bool Metric => throw new NotImplementedException();
        public void SaveNC2(string directory, object use_base_file_name, string file_name, object current_setup_only, tagFMSaveNCFileType file_types, object create_sub_folder, out string err_msg, out int nc_file_cnt, out object nc_file_names, out int doc_file_cnt, out object doc_file_names, out int macro_file_cnt, out object macro_file_names) => throw new NotImplementedException();
        public string NameWithoutExtension => throw new NotImplementedException();
        public FMFeatures Features { get; } = new StandInFeatures();
        public FMSolids Solids => SolidFiles;
        public FMSetups Setups => AllSetups;
        public readonly StandInCurves AllCurves = new StandInCurves();
        public FMCurves curves => AllCurves;
        public FMCurvePtList CreateCurvePtList() => new StandInCurvePtList(AllCurves);
        public int Activations;
        public void Activate() => Activations++;
        public FMPoint AddPoint(double X, double Y, double Z) => throw new NotImplementedException();
        public FMToolCrib ActiveToolCribObj => throw new NotImplementedException();
        public IFMModels Models => throw new NotImplementedException();
        public void SilentImport(string filename, object FMImportType) => throw new NotImplementedException();
        public FMStock Stock => StockBox;
    }

    /// <summary>Solids imported from files: the files, in order.</summary>
    public class StandInSolids : List<string>, FMSolids { }

    /// <summary>The stock as a box in world coordinates: min X, Y, Z, max X, Y, Z.</summary>
    public partial class StandInStock : FMStock
    {
        public double[] Box = new double[6];
        /// <summary>
        /// Whatever coordinate_system or specified_ucs_or_setup asks for, this stub hands back the
        /// six stored Box values unchanged, whereas the host gives the box in the requested space.
        /// A new stock reports all zeros until Box is filled.
        /// </summary>
        public void BoundingBox(out double minX, out double minY, out double minZ, out double maxX, out double maxY, out double maxZ, tagFMCoordinateSpace coordinate_system = tagFMCoordinateSpace.eCS_World, object specified_ucs_or_setup = null)
        { minX = Box[0]; minY = Box[1]; minZ = Box[2]; maxX = Box[3]; maxY = Box[4]; maxZ = Box[5]; }

        public string Name { get; set; } = "Stock";
        public void Delete(bool invalidate_toolpaths = true) => throw new NotImplementedException();
        public void GetLocation(out double X, out double Y, out double Z) => throw new NotImplementedException();
        public tagFMIndexType IndexType { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public bool ToolDominant { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public bool SingleProgram { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public string TouchOffSetup { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public bool SingleProgramWithProgramStop { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public void ExportToSTL(string stl_file_name, out string err_msg) => throw new NotImplementedException();
    }

    /// <summary>An operation: its own attributes, falling back to the document's.</summary>
    public partial class StandInOperation : FMOperation
    {
        private readonly StandInDocument doc;
        public readonly StandInAttributes Attributes = new StandInAttributes();
        public StandInOperation(StandInDocument document, string name) { doc = document; Name = name; }

        public string Name { get; }
        public dynamic this[tagFMAttributeId attr_id, object sub_id = null] => Attributes.Get(attr_id, sub_id) ?? doc.Attributes.Get(attr_id, sub_id);
        public void SetAttribute(tagFMAttributeId attr_id, object sub_id, object newVal, bool reset, object invalidate_toolpaths) => Attributes.Set(attr_id, sub_id, newVal, reset);

    }
}
