// Stand-in for the BIM host's API: the enumerations the translator names.
namespace Autodesk.Revit.DB
{
    /// <summary>
    /// The members here count up from 0 after INVALID = -1, while Revit's BuiltInCategory and
    /// BuiltInParameter members carry their own fixed negative values, so casting any of these to
    /// int gives numbers that differ from Revit's.
    /// </summary>
    public enum BuiltInCategory { INVALID = -1, OST_GenericModel, OST_Casework, OST_CommunicationDevices, OST_DataDevices, OST_Doors, OST_DuctAccessory, OST_DuctTerminal, OST_ElectricalEquipment, OST_ElectricalFixtures, OST_FireAlarmDevices, OST_Furniture, OST_FurnitureSystems, OST_LightingDevices, OST_LightingFixtures, OST_MechanicalEquipment, OST_NurseCallDevices, OST_PipeAccessory, OST_PipeFitting, OST_Planting, OST_PlumbingFixtures, OST_SecurityDevices, OST_Site, OST_SpecialityEquipment, OST_StairsRailing, OST_StructConnectionSymbols, OST_StructuralColumns, OST_StructuralFoundation, OST_StructuralFraming, OST_StructuralStiffener, OST_TelephoneDevices, OST_Windows }
    public enum BuiltInParameter { INVALID = -1, ALL_MODEL_COST, ALL_MODEL_DESCRIPTION, ALL_MODEL_MANUFACTURER, ALL_MODEL_MODEL, ALL_MODEL_TYPE_COMMENTS, ALL_MODEL_URL, CASEWORK_HEIGHT, CASEWORK_WIDTH, CONNECTOR_DIAMETER, CONNECTOR_HEIGHT, CONNECTOR_WIDTH, DOOR_CONSTRUCTION_TYPE, DOOR_FINISH, DOOR_FIRE_RATING, EXTRUSION_LOCK_PARAM_1, EXTRUSION_LOCK_PARAM_2, EXTRUSION_START_PARAM, EXTRUSION_END_PARAM, FURNITURE_DEPTH, MATERIAL_ID_PARAM, OMNICLASS_CODE, PLANTING_PLANTING_HEIGHT, RBS_CALCULATED_SIZE, RBS_DISTRIBUTION_SYSTEM, RBS_DUCT_FITTING_LOSS_COEFF_PARAM, RBS_DUCT_FITTING_LOSS_COEFF_TABLE_PARAM, RBS_DUCT_FITTING_LOSS_METHOD_PARAM, RBS_DUCT_FLOW_CONFIGURATION, RBS_DUCT_FLOW_CONFIGURATION_PARAM, RBS_DUCT_FLOW_DIRECTION_PARAM, RBS_DUCT_FLOW_FORMULA_PARAM, RBS_DUCT_FLOW_PARAM, RBS_DUCT_LOSS_COEFFICIENT_PARAM, RBS_DUCT_LOSS_METHOD_PARAM, RBS_DUCT_PRESSURE_DROP_PARAM, RBS_ELEC_APPARENT_LOAD_PARAM, RBS_ELEC_APPARENT_LOAD_PHASE_A_PARAM, RBS_ELEC_APPARENT_LOAD_PHASE_B_PARAM, RBS_ELEC_APPARENT_LOAD_PHASE_C_PARAM, RBS_ELEC_CIRCUIT_NAMING_SCHEME_PARAM, RBS_ELEC_CIRCUIT_PREFIX, RBS_ELEC_CIRCUIT_PREFIX_SEPARATOR, RBS_ELEC_ENCLOSURE, RBS_ELEC_IS_MOTOR_PARAM, RBS_ELEC_MAINS, RBS_ELEC_MODIFICATIONS, RBS_ELEC_MOUNTING, RBS_ELEC_NO_1_POLE_BREAKER_SPACES, RBS_ELEC_NUMBER_OF_POLES, RBS_ELEC_PANEL_NAME, RBS_ELEC_PANEL_SCHEDULE_PHASE_A_APPARENT_CURRENT, RBS_ELEC_PANEL_SCHEDULE_PHASE_B_APPARENT_CURRENT, RBS_ELEC_PANEL_SCHEDULE_PHASE_C_APPARENT_CURRENT, RBS_ELEC_POWER_FACTOR_PARAM, RBS_ELEC_POWER_FACTOR_STATE_PARAM, RBS_ELEC_SHORT_CIRCUIT_RATING_PARAM, RBS_ELEC_VOLTAGE, RBS_ELEC_VOLTAGE_PARAM, RBS_FIXTURE_COLD_WATER_FIXTURE_UNITS_PARAM, RBS_FIXTURE_DFU_PARAM, RBS_FIXTURE_HOT_WATER_FIXTURE_UNITS_PARAM, RBS_LOAD_CLASSIFICATION_PARAM, RBS_PIPE_ALLOW_SLOPE_ADJUSTMENTS_PARAM, RBS_PIPE_CW_CONN_PARAM, RBS_PIPE_DRAIN_CONN_PARAM, RBS_PIPE_FIXTURE_FLOW_PARAM, RBS_PIPE_FLOW_CONFIGURATION_PARAM, RBS_PIPE_FLOW_DIRECTION_PARAM, RBS_PIPE_FLOW_FORMULA_PARAM, RBS_PIPE_FLOW_PARAM, RBS_PIPE_HW_CONN_PARAM, RBS_PIPE_INSULATION_THICKNESS, RBS_PIPE_LINING_THICKNESS_PARAM, RBS_PIPE_LOSS_COEFFICIENT_PARAM, RBS_PIPE_LOSS_METHOD_PARAM, RBS_PIPE_PRESSURE_DROP_PARAM, RBS_PIPE_VENT_CONN_PARAM, REVOLUTION_END_ANGLE, REVOLUTION_START_ANGLE, SPACE_ELEC_LIGHTING_WATTAGE, STRUCTURAL_FOUNDATION_WALL_LENGTH_PARAM, STRUCTURAL_FOUNDATION_WALL_THICKNESS_PARAM, STRUCTURAL_FOUNDATION_WALL_WIDTH_PARAM }
    public enum BuiltInParameterGroup { INVALID = -1, PG_CONSTRUCTION, PG_DATA, PG_ELECTRICAL, PG_ELECTRICAL_LOADS, PG_GEOMETRY, PG_IDENTITY_DATA, PG_MATERIALS, PG_MECHANICAL, PG_MECHANICAL_AIRFLOW, PG_PLUMBING }
    public enum ParameterType { Invalid, Text, Integer, Number, Length, Area, Volume, Angle, YesNo, Mass, MassDensity, Period, HVACVelocity, Force, Stress, HVACTemperature, HVACEnergy, HVACPower, ElectricalCurrent, ElectricalPotential, ElectricalFrequency }
    public enum StorageType { None, Integer, Double, String, ElementId }
    public enum ConnectorProfileType { Invalid, Round, Rectangular, Oval }
    public enum FlowDirectionType { Bidirectional, In, Out }
    public enum IFCVersion { Default, IFC2x2, IFC2x3, IFC2x3CV2, IFC2x3FM, IFC4, IFC4RV, IFC4DTV }
    public enum ProfilePlaneLocation { Start, Middle, End }
    public enum SetComparisonResult { Disjoint, Equal, Overlap, Subset, Superset }
    public enum TransactionStatus { Uninitialized, Started, Committed, RolledBack }
    public enum FailureProcessingResult { Continue, ProceedWithCommit, ProceedWithRollBack }
    public enum FailureSeverity { None, Warning, Error }
    public enum ViewType { Undefined, FloorPlan, Elevation, Section, ThreeD }
    public enum ViewFamily { Invalid, ThreeDimensional, Section }
    public enum DisplayStyle { Wireframe, HLR, Shading, Realistic }
}

namespace Autodesk.Revit.DB.Structure { public enum StructuralType { NonStructural } }
namespace Autodesk.Revit.DB.Plumbing
{
    public enum PipeSystemType { UndefinedSystemType, SupplyHydronic, ReturnHydronic, Sanitary, DomesticHotWater, DomesticColdWater, OtherPipe, FireProtectWet, FireProtectDry, FireProtectPreaction, FireProtectOther }
    public enum PipeFlowConfigurationType { Calculated, Preset, Specified, Fixture }
    public enum PipeLossMethodType { NoLoss, LossCoefficient, PressureDrop }
}

namespace Autodesk.Revit.DB.Mechanical
{
    public enum DuctSystemType { UndefinedSystemType, SupplyAir, ReturnAir, ExhaustAir, OtherAir }
    public enum DuctFlowConfigurationType { Calculated, Preset, Specified }
    public enum DuctLossMethodType { NoLoss, LossCoefficient, PressureDrop }
}

namespace Autodesk.Revit.DB.Electrical
{
    public enum ElectricalSystemType { UndefinedSystemType, Data, PowerCircuit, Telephone, Security, FireAlarm, NurseCall, Controls, Communication, PowerUnBalanced, PowerBalanced }
    public enum PowerFactorStateType { LeadingOrNotSpecified, Lagging }
}

namespace Autodesk.Revit.ApplicationServices
{
    public enum LanguageType { Unknown, English_USA, German, Spanish, French, Italian, Dutch, Chinese_Simplified, Chinese_Traditional, Japanese, Korean, Russian, Czech, Polish, Hungarian, Brazilian_Portuguese }
}
