// The translator's data model: features, solid bodies, connectors, descriptions, appearances and export settings.
using System;
using System.Collections.Generic;

namespace Autodesk.Inventor.RFATranslator.Translate.Component
{
    /// <summary>
    /// Base for every modelled feature. Members left unset keep their C# defaults: Type is
    /// Extrusion and Operation is Join, because those are the first enum members. Visible starts
    /// true, and SolidBodyIds starts as an empty list rather than null. The subclasses below
    /// override the Type getter with a fixed value.
    /// </summary>
    [Serializable] public class Feature : Element
    {
        // One value may stand under several names: the files name it differently in different places.
        public enum FeatureType { Extrusion, Revolve, Sweep, Loft, Pattern, Revolution = Revolve, Revolved = Revolve }
        /// <summary>
        /// Like FeatureType, the extra names here share one underlying value: CUT, Subtract and
        /// kCutOperation all equal OT_CUT. Comparisons and Enum.Parse accept any of them, but
        /// ToString on such a value may return any one of the names.
        /// </summary>
        public enum OperationType { Join, Intersect, OT_CUT, CUT = OT_CUT, Subtract = OT_CUT, kCutOperation = OT_CUT }
        /// <summary>
        /// The subclasses override only the getter. The inherited setter still writes the base
        /// backing field, but reading Type on an Extrusion, Revolution, Sweep, Loft or Pattern
        /// returns that subclass's fixed value whatever was set.
        /// </summary>
        public virtual FeatureType Type { get; set; }
        public OperationType Operation { get; set; }
        public bool Visible { get; set; } = true;
        /// <summary>
        /// Ids of the SolidBody elements this feature produces or touches. They are resolved
        /// through ElementManager.FindElement, which returns null for an id it cannot find.
        /// </summary>
        public List<uint> SolidBodyIds { get; set; } = new List<uint>();
    }

    [Serializable] public class SolidBody : Element
    {
        /// <summary>
        /// The reverse link to Feature.SolidBodyIds. Each list is stored separately, so nothing
        /// here keeps the two sides consistent.
        /// </summary>
        public List<uint> AffectedFeaturesId { get; set; } = new List<uint>();
    }

    [Serializable] public class Extrusion : Feature
    {
        /// <summary>
        /// Holds the extent and parameter links of an extrusion. Every id field defaults to 0,
        /// which equals Element.InvalidId, so an id that was never set reads as "no reference".
        /// </summary>
        [Serializable] public class ExtrusionDef
        {
            public uint SketchId { get; set; }
            public double StartOffset { get; set; }
            public double EndOffset { get; set; }
            public List<Profile> Profiles { get; set; } = new List<Profile>();
            public uint AlignedStartRefPlaneId { get; set; }
            public uint AlignedEndRefPlaneId { get; set; }
            public uint StartOffsetParameterId { get; set; }
            public uint EndOffsetParameterId { get; set; }
            public uint ExtrudeParameterId { get; set; }
            public uint AssociateStartParameterId { get; set; }
            public uint AssociateEndParameterId { get; set; }
            /// <summary>
            /// Each getter returns its matching property unchanged, so callers may use either form.
            /// </summary>
            public uint GetAlignedStartRefPlaneId() { return AlignedStartRefPlaneId; }
            public uint GetAlignedEndRefPlaneId() { return AlignedEndRefPlaneId; }
            public uint GetStartOffsetParameterId() { return StartOffsetParameterId; }
            public uint GetEndOffsetParameterId() { return EndOffsetParameterId; }
            public uint GetExtrudeParameterId() { return ExtrudeParameterId; }
            public uint GetAssociateStartParameterId() { return AssociateStartParameterId; }
            public uint GetAssociateEndParameterId() { return AssociateEndParameterId; }
        }

        /// <summary>
        /// Fixed to Extrusion; see the note on Feature.Type about the inherited setter.
        /// </summary>
        public override FeatureType Type { get { return FeatureType.Extrusion; } }
        public ExtrusionDef Definition { get; set; } = new ExtrusionDef();
        public uint StartReferencePlaneId { get; set; }
        public uint EndReferencePlaneId { get; set; }
    }

    [Serializable] public class Revolution : Feature
    {
        /// <summary>
        /// Angles and their driving parameter ids for a revolve. As in ExtrusionDef, an unset
        /// parameter id reads as 0, which is Element.InvalidId.
        /// </summary>
        [Serializable] public class RevolutionDef
        {
            public double StartAngle { get; set; }
            public double EndAngle { get; set; }
            public uint StartAngleParamId { get; set; }
            public uint EndAngleParamId { get; set; }
            public uint GetStartAngleParamId() { return StartAngleParamId; }
            public uint GetEndAngleParamId() { return EndAngleParamId; }
        }

        public override FeatureType Type { get { return FeatureType.Revolve; } }
        public RevolutionDef Definition { get; set; } = new RevolutionDef();
        public uint SketchId { get; set; }
        /// <summary>
        /// Id of the element that serves as the revolve axis, resolved by id like the other
        /// references.
        /// </summary>
        public uint AxisEntityId { get; set; }
        public List<Profile> Profiles { get; set; } = new List<Profile>();
    }

    [Serializable] public class Sweep : Feature
    {
        /// <summary>
        /// kAlongCurveStart is the first member and so is the default for ProfilePlaneLocation.
        /// </summary>
        public enum ProfilePlaneLocationEnum { kAlongCurveStart, kAlongCurveMidPlane, kAlongCurveEnd }
        public override FeatureType Type { get { return FeatureType.Sweep; } }
        public List<PathEntity> Path { get; set; } = new List<PathEntity>();
        /// <summary>
        /// Index into Path that selects the curve the profile is placed on; it defaults to 0, the
        /// first path entity.
        /// </summary>
        public int ProfileLocationCurveIndex { get; set; }
        public ProfilePlaneLocationEnum ProfilePlaneLocation { get; set; }
        public uint SketchId { get; set; }
        public List<Profile> Profiles { get; set; } = new List<Profile>();
        /// <summary>
        /// These three values stay null (the point and vector) or zero (the offset) until set; no
        /// initializer creates them.
        /// </summary>
        public Point ProfileAttachmentPoint { get; set; }
        public Vector ProfilePlaneNormal { get; set; }
        public double ProfilePlaneOffset { get; set; }
    }

    [Serializable] public class Loft : Feature
    {
        /// <summary>
        /// Each entry of Sections is typed object, so a reader has to type-test it against the two
        /// kinds named in the summary below.
        /// </summary>
        public override FeatureType Type { get { return FeatureType.Loft; } }
        /// <summary>Each section is an EdgeLoop or a ProfileAndSketch.</summary>
        public List<object> Sections { get; set; } = new List<object>();
    }

    [Serializable] public class Pattern : Feature
    {
        [Serializable] public class Occurrence
        {
            /// <summary>
            /// Each occurrence starts as an identity transform, so an occurrence whose Transform is
            /// never set places its copy where the source features already are.
            /// </summary>
            public Matrix Transform { get; set; } = new Matrix();
        }

        public override FeatureType Type { get { return FeatureType.Pattern; } }
        /// <summary>
        /// Ids of the features this pattern repeats; each Occurrence applies its Transform to all
        /// of them.
        /// </summary>
        public List<uint> PatternedFeatures { get; set; } = new List<uint>();
        public List<Occurrence> Occurrences { get; set; } = new List<Occurrence>();
    }

    // Appearances
    [Serializable] public class Asset : Element
    {
        /// <summary>
        /// Raw asset content with no initializer, so it is null until assigned.
        /// </summary>
        public byte[] BinaryStream { get; set; }
        public string ReferenceLabel { get; set; }
        public string DisplayName { get; set; }
    }

    /// <summary>
    /// Appearance data in layers: AppearanceId for the whole part, then lists of per-body,
    /// per-feature and per-face overrides, each pairing a target id with an Asset id.
    /// </summary>
    [Serializable] public class AppearancesData
    {
        public uint AppearanceId { get; set; }
        public List<BodyAppearanceData> BodyAppearanceOverridesData { get; set; } = new List<BodyAppearanceData>();
        public List<FeatureAppearanceData> FeatureAppearanceOverridesData { get; set; } = new List<FeatureAppearanceData>();
        public List<FaceAppearanceData> FaceAppearanceOverridesData { get; set; } = new List<FaceAppearanceData>();
    }

    [Serializable] public class BodyAppearanceData { public uint BodyId { get; set; } public uint AssetId { get; set; } }
    [Serializable] public class FaceAppearanceData { public uint FaceId { get; set; } public uint AssetId { get; set; } }
    [Serializable] public class FeatureAppearanceData
    {
        public uint FeatureId { get; set; }
        public uint AssetId { get; set; }
        /// <summary>
        /// Unlike the lists above, this one has no initializer and stays null unless assigned.
        /// </summary>
        public List<uint> FeatureFaceIds { get; set; }
    }

    // Building data
    [Serializable] public class BIMComponentDescription : Element
    {
        /// <summary>
        /// A single named property. Value is typed object, so its runtime type decides how a reader
        /// has to treat it.
        /// </summary>
        [Serializable] public class ModelProperty
        {
            public string GroupName { get; set; }
            public string Name { get; set; }
            public object Value { get; set; }
        }

        public string OmniClass { get; set; }
        public string RevitCategory { get; set; }
        public Matrix Orientation { get; set; } = new Matrix();
        public List<ModelProperty> ModelProperties { get; set; } = new List<ModelProperty>();

        /// <summary>
        /// Yields pairs lazily in list order, keyed by Name. Duplicate names give separate pairs
        /// and a null Name gives a null key. Changing ModelProperties while the sequence is being
        /// iterated throws, because the List enumerator detects the change.
        /// </summary>
        public IEnumerable<KeyValuePair<string, ModelProperty>> GetModelProperties()
        {
            foreach (ModelProperty p in ModelProperties) yield return new KeyValuePair<string, ModelProperty>(p.Name, p);
        }
    }

    [Serializable] public class BIMConnectorLink : Element
    {
        /// <summary>
        /// Both ends of the link are connector ids. If an id is never set it reads as 0, which is
        /// Element.InvalidId.
        /// </summary>
        public uint connectorId1 { get; set; }
        public uint connectorId2 { get; set; }
    }

    [Serializable] public class BIMConnector : Element
    {
        /// <summary>
        /// MechanicalConnector, MechanicalDuct and PlumbingPipe are aliases that share values with
        /// Electrical, Duct and Pipe, so they compare equal to those members.
        /// </summary>
        public enum BIMConnectorDefinitionType { CableTray, Conduit, Electrical, Duct, Pipe, MechanicalConnector = Electrical, MechanicalDuct = Duct, PlumbingPipe = Pipe }
        public enum BIMConnectorShape { Round, Oval, Rectangular }
        public enum BIMFlowDirection { Bidirectional, In, Out }
        public enum BIMDuctSystemType { Supply, Return, Exhaust, Other, Undefined }
        public enum BIMDuctFlowConfiguration { Uninitialized, Calculated, Specified }
        public enum BIMDuctLossMethodType { Undefined, Coefficient, PressureDrop }
        /// <summary>
        /// This enum has the same member names as BIMDuctLossMethodType but is a separate type, so
        /// values of one cannot be assigned to the other without a cast.
        /// </summary>
        public enum BIMPipeLossMethodType { Undefined, Coefficient, PressureDrop }
        public enum BIMElectricalSystemType { PowerBalanced, PowerCircuit, Communication, Controls, Data, FireAlarm, NurseCall, Security, Telephone }
        public enum BIMElectricalPowerFactorState { LeadingOrNotSpecified, Lagging }
        public enum BIMPipeSystemType { Undefined, DomesticColdWater, DomesticHotWater, FireProtectDry, FireProtectOther, FireProtectPreaction, FireProtectWet, HydronicReturn, HydronicSupply, OtherPipe, Sanitary }
        public enum BIMPipeFlowConfiguration { Uninitialized, Calculated, Specified, Fixture }

        /// <summary>
        /// Direction is the only shared part of a location. The subclasses add either a fixed
        /// Origin point or references to a planar face and an edge geometry.
        /// </summary>
        [Serializable] public class ConnectorLocation { public Vector Direction { get; set; } }
        [Serializable] public class AbsoluteConnectorLocation : ConnectorLocation { public Point Origin { get; set; } }
        [Serializable] public class ReferencedConnectorLocation : ConnectorLocation
        {
            public PlanarFace FaceLocation { get; set; }
            public Geometry EdgeOnLoopLocation { get; set; }
        }

        [Serializable] public class BIMConnectorDefinition
        {
            /// <summary>
            /// Held as the base type, so code reading it tests or casts for the concrete subclass
            /// to reach shape, size and system fields.
            /// </summary>
            public ConnectorLocation ConnectorLocation { get; set; }
            public string Description { get; set; }
        }

        [Serializable] public class BIMCableTrayConnectorDefinition : BIMConnectorDefinition
        {
            public BIMConnectorShape ConnectorShape { get; set; }
            public uint HeightParameterId { get; set; }
            public uint WidthParameterId { get; set; }
            public Vector WidthDirection { get; set; }
        }

        [Serializable] public class BIMConduitConnectorDefinition : BIMConnectorDefinition
        {
            public BIMConnectorShape ConnectorShape { get; set; }
            public uint DiameterParameterId { get; set; }
        }

        /// <summary>
        /// Base for duct and pipe definitions. It carries round sizing through DiameterParameterId
        /// and also the flow direction, flow value and pressure-loss inputs.
        /// </summary>
        [Serializable] public class BIMFlowConnectorDefinition : BIMConnectorDefinition
        {
            public BIMConnectorShape ConnectorShape { get; set; }
            public uint DiameterParameterId { get; set; }
            public BIMFlowDirection FlowDirection { get; set; }
            public string FlowValueExpression { get; set; }
            public double FlowFactor { get; set; }
            public double LossCoefficient { get; set; }
            public string PressureDropExpression { get; set; }
        }

        /// <summary>
        /// Inherits ConnectorShape and DiameterParameterId, and adds height, width and a width
        /// direction for shapes that are not round.
        /// </summary>
        [Serializable] public class BIMDuctConnectorDefinition : BIMFlowConnectorDefinition
        {
            public uint HeightParameterId { get; set; }
            public uint WidthParameterId { get; set; }
            public Vector WidthDirection { get; set; }
            public BIMDuctFlowConfiguration FlowConfiguration { get; set; }
            public BIMDuctLossMethodType LossMethod { get; set; }
            public BIMDuctSystemType SystemType { get; set; }
        }

        /// <summary>
        /// Adds pipe-only flow, loss-method, slope and system settings to the shared flow fields.
        /// </summary>
        [Serializable] public class BIMPipeConnectorDefinition : BIMFlowConnectorDefinition
        {
            public BIMPipeFlowConfiguration FlowConfiguration { get; set; }
            public BIMPipeLossMethodType LossMethod { get; set; }
            public bool AllowSlopeAdjustment { get; set; }
            public BIMPipeSystemType SystemType { get; set; }
        }

        /// <summary>
        /// Holds electrical load data as expression strings, plus the pole count, power factor and
        /// its leading or lagging state.
        /// </summary>
        [Serializable] public class BIMElectricalConnectorDefinition : BIMConnectorDefinition
        {
            public BIMElectricalSystemType SystemType { get; set; }
            public string LoadClassification { get; set; }
            public bool HasMotor { get; set; }
            public double PowerFactor { get; set; }
            public BIMElectricalPowerFactorState PowerFactorState { get; set; }
            public string VoltageExpression { get; set; }
            public int NumberOfPoles { get; set; }
            public string ApparentLoadExpression { get; set; }
            public string ApparentLoadPhase1Expression { get; set; }
            public string ApparentLoadPhase2Expression { get; set; }
            public string ApparentLoadPhase3Expression { get; set; }
        }

        public BIMConnectorDefinitionType DefinitionType { get; set; }
        /// <summary>
        /// DefinitionType and Definition are separate properties, and nothing in this class forces
        /// Definition's runtime type to match DefinitionType.
        /// </summary>
        public BIMConnectorDefinition Definition { get; set; }
    }

    // Export settings
    [Serializable] public class RevitExportSettings
    {
        public enum RevitFileFormatType { RevitFormat_RFA, RevitFormat_IFC }
        /// <summary>
        /// Defaults to RevitFormat_RFA because it is the first member; IFCExportSettings switches
        /// it in its constructor.
        /// </summary>
        public RevitFileFormatType RevitFileFormat { get; set; }
    }

    [Serializable] public class RFAExportSettings : RevitExportSettings
    {
        public enum RFAExportMethod { NativeFeatures, DraftDerivedSubstitutedRFA }
        public enum RevitFamilyTemplateType { UseGenericModel, AdaptiveGeneric, FormBased = AdaptiveGeneric }
        /// <summary>
        /// Defaults to NativeFeatures, so NativeFeaturesRFAExportSettings needs no constructor,
        /// while DerivedSubstituteRFAExportSettings sets its own method.
        /// </summary>
        public RFAExportMethod ExportMethod { get; set; }
        public string FilePath { get; set; }
    }

    [Serializable] public class NativeFeaturesRFAExportSettings : RFAExportSettings
    {
        public Part InventorPart { get; set; }
        /// <summary>
        /// Defaults to UseGenericModel. FormBased shares its value with AdaptiveGeneric, so the two
        /// compare equal.
        /// </summary>
        public RevitFamilyTemplateType FamilyTemplateType { get; set; }
    }

    [Serializable] public class DerivedSubstituteRFAExportSettings : RFAExportSettings
    {
        /// <summary>
        /// The base constructors run first and leave RevitFileFormat as RFA, then this line
        /// switches the method.
        /// </summary>
        public DerivedSubstituteRFAExportSettings() { ExportMethod = RFAExportMethod.DraftDerivedSubstitutedRFA; }
        public DerivedSubstituteData Data { get; set; }
        public string CustomFamilyTemplateFilenname { get; set; }
    }

    [Serializable] public class IFCExportSettings : RevitExportSettings
    {
        public enum IFCExportMethod { BuildingComponent, CustomDerivedSubstitutedIFC }
        public enum IFCFileVersion { IFC_Coordination_View, IFC_Structural_View, IFC_FM_Handover_View }
        /// <summary>
        /// Forces IFC for every IFC settings object. ExportMethod keeps its default,
        /// BuildingComponent, unless a subclass changes it.
        /// </summary>
        public IFCExportSettings() { RevitFileFormat = RevitFileFormatType.RevitFormat_IFC; }
        public IFCExportMethod ExportMethod { get; set; }
        public string FilePath { get; set; }
        public IFCFileVersion FileVersion { get; set; }
    }

    [Serializable] public class DerivedSubstituteIFCExportSettings : IFCExportSettings
    {
        /// <summary>
        /// Runs after the IFCExportSettings constructor, so the object ends up with format IFC and
        /// method CustomDerivedSubstitutedIFC.
        /// </summary>
        public DerivedSubstituteIFCExportSettings() { ExportMethod = IFCExportMethod.CustomDerivedSubstitutedIFC; }
        public DerivedSubstituteData Data { get; set; }
        public string CustomFamilyTemplateFilenname { get; set; }
    }

    [Serializable] public class ADSKIFCExportSettings : IFCExportSettings
    {
        /// <summary>
        /// Inherits the IFC format and the BuildingComponent default method from IFCExportSettings.
        /// </summary>
        public string JALRANIXFilename { get; set; }
    }

}

namespace Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions
{
    public enum ErrorCode
    {
        /// <summary>
        /// None is the first member, value 0, so an ErrorCode that is never set reads as None.
        /// </summary>
        None, E_REVIT_WARNING, E_REVIT_ERROR, TRANSLATION_UNEXPECTED_ERROR, InventorDWGExportFailed,
        APPEARANCE_CREATION_FAILURE, EmptyAssetError, MaterialCreatorFailed, SetFamilyAppearanceTransactionFailureError, kBodyAppearanceCreatorFailure,
        ConnectorCreatorUnknownConnectorType, ConnectorLinkConnectorMissing, ConnectorLinkCreatorTransactionFail, CreateRevitConnectorFailed,
        CreateBIMComponentDescriptionParameterError, CreateBIMComponentDescriptionTransactionError,
        FAMILY_ADD_PARAMETER_FAILED, FAMILY_SET_FORMULA_FAILED, FAMILY_SET_PARAMETER_VALUE_FAILED, FailedToSetParameterToElement, ParameterElementNotSupportIt,
        EXTRUSION_ADD_CONSTRAINT_FAILED, EXTRUSION_CREATION_FAILURE, FeatureExtrusionError, ErrorCreatingRevolution, ErrorCreatingSketchPlane,
        LoftCreatorFailed, PatternCreatorFailed, SolidBodyCreationFailure, SweepCreatorFailed, kSweepCreatorFailure, SweepPathCreationFailure,
        SweepPathProfileCreationFailure, SweepPathRefAlignmentCreationFailure, kFailedToCreateSweepProfile, kUnsupportedSweepProfilePlaneLocation,
        FaceMatchingFails, FailToCreateCylindricalFace, GENERIC_FACE_CREATION_FAILURE, PlanarFaceCreationFailure, RevolvedFaceCreatorFailedToCreateFace,
        kConicalFaceCreatorFailure, ReferenceCurveCreationFailure, ReferencePlaneCreatorError, kFailedToCreateProfileRefPlane,
        MESSAGE_CODE_PROFILE_PLANE_CREATION_FAILED, MESSAGE_CODE_REFERENCE_PLANE_COMPUTE_FAILED
    }

    [Serializable] public class CreatorError
    {
        /// <summary>
        /// Pairs the id of the element whose creation failed with a code and free-form detail text.
        /// </summary>
        public CreatorError(uint elementId, ErrorCode errorCode, string additionalInformation)
        {
            ElementId = elementId; ErrorCode = errorCode; AdditionalInformation = additionalInformation;
        }

        public uint ElementId { get; set; }
        public ErrorCode ErrorCode { get; set; }
        public string AdditionalInformation { get; set; }
        /// <summary>
        /// Joins the three parts with spaces. For example, id 12 with EXTRUSION_CREATION_FAILURE
        /// and text "no profile" gives "12 EXTRUSION_CREATION_FAILURE no profile". A null
        /// AdditionalInformation becomes an empty string, which leaves a trailing space.
        /// </summary>
        public override string ToString() { return ElementId + " " + ErrorCode + " " + AdditionalInformation; }
    }
}
