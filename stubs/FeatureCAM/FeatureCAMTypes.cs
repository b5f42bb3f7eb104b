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
        FMPartDocumentation PartDocumentation { get; }
        FMWindow ActiveWindow { get; }
        /// <summary>Document (machining) attribute; null when not set.</summary>
        [System.Runtime.CompilerServices.IndexerName("Attribute")]
        dynamic this[tagFMAttributeId attr_id, object sub_id = null] { get; }
        void SetAttribute(tagFMAttributeId attr_id, object sub_id = null, object newVal = null, bool reset = false, object invalidate_toolpaths = null);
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
    public interface FMCurves : IEnumerable
    {
        FMCurve AddRevolvedProfile(FMModel model, double tolerance, double merge_tolerance);
    }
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
    public interface FMToolMaps : IFMToolMaps { }
    public interface FMToolCribs { }
    public interface FMToolCrib
    {
        string Name { get; }
        FMToolList BackBores { get; }
        FMToolList BoringBars { get; }
        FMToolList ChamferMills { get; }
        FMToolList CounterBores { get; }
        FMToolList CounterSinks { get; }
        FMToolList EndMills { get; }
        FMToolList FaceMills { get; }
        FMToolList GrooveTools { get; }
        FMToolList PlungeRoughers { get; }
        FMToolList Probes { get; }
        FMToolList Reamers { get; }
        FMToolList RoundingMills { get; }
        FMToolList SideMills { get; }
        FMToolList SpotDrills { get; }
        FMToolList Taps { get; }
        FMToolList ThreadMills { get; }
        FMToolList ThreadingTools { get; }
        FMToolList TurningTools { get; }
        FMToolList TwistDrills { get; }
    }
    /// <summary>One of the crib's tool collections.</summary>
    public interface FMToolList : IEnumerable { int Count { get; } }

    /// <summary>What every tool kind has; the kinds add their own dimensions.</summary>
    public interface IFMTool
    {
        string Name { get; }
        bool Metric { get; }
        string Holder { get; }
        double ExposedLength { get; }
        int DefToolSlot { get; }
        tagFMCoolantType CoolantOverride { get; }
        void SaveHolderGeomAsSTL(string file_name, bool metric);
    }
    public interface FMEndMill : IFMEndMill
    {
        bool IsBallEnd { get; }
        bool IsFormTool { get; }
        FMGeoms GetCopyOfFormCurve(bool metric);
    }
    public interface FMFaceMill : IFMFaceMill
    {
        bool CornerIsChamfer { get; }
        double Height { get; }
    }
    public interface FMPlungeMill : IFMPlungeMill { double InsertTipRadius { get; } }
    public interface FMProbe : IFMTool
    {
        double BallDiameter { get; }
        double StemDiameter { get; }
        double LowerShankDiameter { get; }
        double UpperShankDiameter { get; }
        double ShankLength { get; }
        double TaperLength { get; }
        double OverallLength { get; }
    }
    public interface FMReam : IFMReam { }
    public interface FMRoundingMill : IFMRoundingMill { }
    public interface FMSideMill : IFMTool
    {
        double Diameter { get; }
        double ArborDiameter { get; }
        double CutterWidth { get; }
        double NeckLength { get; }
        double ShankDiameter { get; }
        double OverallLength { get; }
        double TipRadius { get; }
        int Teeth { get; }
        bool IsFormTool { get; }
    }
    public interface FMSpotDrill : IFMTool
    {
        double Diameter { get; }
        double BodyDiameter { get; }
        double Length { get; }
        double OverallLength { get; }
        double TipAngle { get; }
        bool IsCenterDrill { get; }
        double CenterDrillIncludedAngle { get; }
    }
    public interface FMTwistDrill : IFMTool
    {
        double Diameter { get; }
        double Length { get; }
        double OverallLength { get; }
        double angle { get; }
        bool IsFormTool { get; }
        FMGeoms GetCopyOfFormCurve(bool metric);
    }
    public interface FMTap : IFMTool
    {
        double Diameter { get; }
        double Length { get; }
        double OverallLength { get; }
        double thread { get; }
        bool IsLeftHandTool { get; }
    }
    public interface FMThreadMill : IFMTool
    {
        double CutterDiameter { get; }
        double CutterLength { get; }
        double BodyDiameter { get; }
        double BodyLength { get; }
        double ShankDiameter { get; }
        double OverallLength { get; }
        double Taper { get; }
        double MaxPitch { get; }
        int Flutes { get; }
    }
    public interface FMCounterBore : IFMCounterBore { }
    public interface FMCounterSink : IFMCounterSink
    {
        double BodyDiameter { get; }
        double FlatDiameter { get; }
        double angle { get; }
    }
    public interface FMChamferMill : IFMChamferMill { double angle { get; } }
    public interface FMBackBore : IFMBackBore { }
    public interface FMBoringBar : IFMBoringBar { }
    /// <summary>Turning and grooving tools.</summary>
    public interface FMLatheTool : IFMLatheTool
    {
        tagFMTurnToolType Type { get; }
        tagFMTurnInsertShape InsertShape { get; }
        double InscrCircDia { get; }
        double InsertTipAngle { get; }
        double InsertWidth { get; }
        double Depth { get; }
        double HolderHeight { get; }
        double DefaultBAxisAngle { get; }
        double angle { get; }
        bool IsLeftHandTool { get; }
        bool IsSideCut { get; }
    }
    public interface FMThreadTool : IFMTool
    {
        tagFMTurnToolType Type { get; }
        tagFMTurnHolderOrientation HolderOrientation { get; }
        double HolderHeight { get; }
        double HolderLength { get; }
        double InsertTipAngle { get; }
        double InsertTipRadius { get; }
        double MaxPitch { get; }
        bool IsLeftHandTool { get; }
    }

    public interface IFMGeom { }
    public interface FMGeom : IFMGeom { }
    public interface FMGLine : IFMGLine { }
    public interface FMGCircle : IFMGCircle { }
    public interface FMGPoint : IFMGPoint { }
    public interface FMModel : IFMModel { }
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
        /// <summary>
        /// Both constructors discard their arguments, and the attribute has no Scope or Identifier
        /// property, unlike System.Runtime.InteropServices.TypeIdentifierAttribute, which keeps
        /// both.
        /// </summary>
        public TypeIdentifierAttribute(string scope, string identifier) { }
    }
}
