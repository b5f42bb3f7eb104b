// Stand-in for the CAM host's type library: the types (coclass interfaces, enums, base
// interfaces) that the parts' declaration files and callers name and that no file declares.
// Only the members callers use; enum values are this stand-in's own numbering. VARIANT results
// are typed dynamic, as the embedded interop types give them to callers.
using System.Collections;

namespace FeatureCAM
{
    public enum tagFMAttributeId
    {
        eAID_PostPword = 1,
        eAID_BottomFinishAllowance, eAID_BottomLeaveAllowance, eAID_BottomSemiFinishAllowance,
        eAID_ChamferCutterComp, eAID_CutterComp, eAID_DoSemiFinish, eAID_FaceFinishAllowance,
        eAID_FaceZIncrement, eAID_FinishAllowance, eAID_FinishBottom, eAID_FinishLeaveAllowance,
        eAID_FinishZIncrement, eAID_HoleCycleType, eAID_MillStepover, eAID_MinPeck, eAID_PeckDepth,
        eAID_PeckDepth2, eAID_RoughCutterComp, eAID_RoughZIncrement, eAID_SemiFinishAllowance,
        eAID_Stepover, eAID_SurfaceCutterComp, eAID_SurfaceFinishAxialOffset3D,
        eAID_SurfaceFinishLeaveAllowance, eAID_SurfaceFinishZIncrement, eAID_SurfaceRoughAxialOffset3D,
        eAID_SurfaceRoughOffset3D, eAID_SurfaceRoughStepover, eAID_SurfaceRoughZIncrement,
        eAID_ThdMillCutterComp, eAID_ThdMillFinishAllowance, eAID_TurnGrvRoughDOC, eAID_TurnRoughDOC,
        eAID_TurnTNRRough, eAID_TurnTNRSemi, eAID_TurnWSP, eAID_ZEnd, eAID_ZStart
    }
    public enum tagFMAttributeFeatureType { eAT_Hole = 1, eAT_Slot, eAT_Wedm }
    public enum tagFMMacroButtonFaceId { eMBFID_UpArrow = 1, eMBFID_DwnArrow }
    public enum tagFMUIType { }
    public enum tagFMTurretIDType { }
    public enum tagFMTurningInputMode { }
    public enum tagFMIndexType { }

    /// <summary>The running application (coclass of IApplication).</summary>
    public interface Application : IApplication
    {
        new FMDocument ActiveDocument { get; }
        /// <summary>Full path of the host program's file.</summary>
        string path { get; }
    }
    public interface FMDocument : IFMDocument
    {
        FMOperations SelectedOperations { get; }
        /// <summary>Document (machining) attribute; null when not set.</summary>
        [System.Runtime.CompilerServices.IndexerName("Attribute")]
        dynamic this[tagFMAttributeId attr_id, object sub_id = null] { get; }
        void SetAttribute(tagFMAttributeId attr_id, object sub_id = null, object newVal = null, bool reset = false, object invalidate_toolpaths = null);
        FMCurves curves { get; }
        FMCurvePtList CreateCurvePtList();
        void Activate();
    }
    public interface FMCmdBars
    {
        void CreateButton(string bar_name, string button_name, tagFMMacroButtonFaceId face_id);
        void CreateCustomButton(string bar_name, string button_name, string small_icon, string large_icon);
        void DeleteButton(string bar_name, string button_name);
    }
    public interface IFMDllAddIn { }
    public interface FMDllAddIn : IFMDllAddIn { }

    public interface FMOperation : IFMOperation { }
    public interface FMOperations : IEnumerable
    {
        int Count { get; }
        FMOperation Item(object index);
    }
    public interface FMFeature : IFMFeature { }
    public interface FMFeatures : IEnumerable
    {
        int Count { get; }
        FMFeature Item(object index);
        FMPointListPattern AddPointListPattern(FMFeature feature);
    }
    public enum tagFMPointListSortType { ePLST_ShortestPath = 1 }
    public interface FMPointListPattern
    {
        void AddPointsFromCurve(FMCurve curve);
        void SortPoints(tagFMPointListSortType sort_type);
    }
    public interface FMCurve : IFMCurve
    {
        void BoundingBox(out double minX, out double minY, out double minZ, out double maxX, out double maxY, out double maxZ,
            tagFMCoordinateSpace coordinate_system = tagFMCoordinateSpace.eCS_World, object specified_ucs_or_setup = null);
    }
    public interface FMCurves : IEnumerable { }
    public interface FMCurvePtList
    {
        void AddPt(double x, double y, double z);
        void AddArc(double x, double y, double z, double center_x, double center_y, double center_z, bool ccw);
        FMCurve AddCurveFromPtList(bool closed);
    }
    public interface FMSetup : IFMSetup { }
    public interface FMSetups : IFMSetups { }
    public interface FMOperToolMap : IFMOperToolMap { }
    public interface FMStock : IFMStock { }
    public interface FMPoint : IFMPoint { }
    public interface FMSolids { void Add(string file_name); }
    public interface FMToolMaps { }
    public interface FMToolCribs { }
    public interface FMToolCrib { }
    public interface IFMTool { string Name { get; } }
    public interface IFMGeom { }
    public interface FMGCurve : IFMGCurve { }
    public interface FMGeoms : IEnumerable
    {
        int Count { get; }
        dynamic Item(object index);
    }
    public interface FMPostOptionsMill { }
    public interface FMPostOptionsTurn { }
    public interface FMPostOptionsWire { }
}

namespace FeatureCAM
{
    /// <summary>
    /// The declaration files mark their types [TypeIdentifier], as embedded (no-PIA) copies. Here they
    /// are built once into a referenced assembly, where the compiler would take types so marked for
    /// embedded copies and hide them; inside namespace FeatureCAM the name binds to this inert
    /// attribute instead.
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Interface | System.AttributeTargets.Enum | System.AttributeTargets.Delegate | System.AttributeTargets.Struct)]
    internal sealed class TypeIdentifierAttribute : System.Attribute
    {
        public TypeIdentifierAttribute() { }
        public TypeIdentifierAttribute(string scope, string identifier) { }
    }
}
