/*
 * Adapts Inventor-side settings and names to Revit API values and wraps a few Revit API calls
 * behind static helpers. IFCFileVersionSupport converts an IFC file version setting to a Revit
 * IFCVersion and reports whether that version is supported. GetPropertyNameToBuiltInParameterMap
 * gives a lookup from property names to Revit built-in parameters. RevitAPIWrapper forwards
 * reference-plane, face, plane and asset calls to single Revit API methods, so callers get these
 * values through one place.
 */
using System.Collections.Generic;

using Autodesk.Revit.DB;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Plane = Autodesk.Revit.DB.Plane;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer
{
    /// <summary>
    /// Stateless helpers, exposed as static methods.
    /// </summary>
    internal class RevitAPISupport
    {
        /// <summary>
        /// The out value is always set, even when the method returns false, so callers must check
        /// the return value before using it.
        /// </summary>
        public static bool IFCFileVersionSupport(IFCExportSettings.IFCFileVersion ifcFileVersion, out IFCVersion revitIFCVersion)
        {
            bool isSupport = true;
            revitIFCVersion = IFCVersion.Default;
            switch (ifcFileVersion)
            {
                // Coordination View maps to IFC2x3CV2 and Structural View maps to IFC4RV; both
                // return true.
                case IFCExportSettings.IFCFileVersion.IFC_Coordination_View:
                    revitIFCVersion = IFCVersion.IFC2x3CV2;
                    break;
                case IFCExportSettings.IFCFileVersion.IFC_Structural_View:
                    revitIFCVersion = IFCVersion.IFC4RV;
                    break;
                case IFCExportSettings.IFCFileVersion.IFC_FM_Handover_View:
                    revitIFCVersion = IFCVersion.IFC2x3FM;
                    // FM Handover still sets IFC2x3FM but is the only case that returns false.
                    isSupport = false;
                    break;
                default:
                    // Any other version value falls back to IFC2x2 and is reported as supported.
                    revitIFCVersion = IFCVersion.IFC2x2;
                    break;
            }
            return isSupport;
        }

        /// <summary>
        /// Returns a new 46-entry dictionary on each call, so a caller can change its copy without
        /// affecting other callers. Keys use the default case-sensitive string comparer: "Cost" is
        /// capitalised while every other key is lower case, so looking up "cost" finds nothing.
        /// Adding a duplicate key to this initializer would throw when the dictionary is built.
        /// </summary>
        public static Dictionary<string, BuiltInParameter> GetPropertyNameToBuiltInParameterMap()
        {
            return new Dictionary<string, BuiltInParameter>()
                {
                    {"description", BuiltInParameter.ALL_MODEL_DESCRIPTION},
                    {"manufacturer", BuiltInParameter.ALL_MODEL_MANUFACTURER},
                    {"model", BuiltInParameter.ALL_MODEL_MODEL},
                    {"url", BuiltInParameter.ALL_MODEL_URL},
                    {"Cost", BuiltInParameter.ALL_MODEL_COST},
                    {"type_comments", BuiltInParameter.ALL_MODEL_TYPE_COMMENTS},
                    {"max_flow", BuiltInParameter.RBS_DUCT_FLOW_CONFIGURATION},
                    {"min_flow", BuiltInParameter.RBS_CALCULATED_SIZE},
                    {"construction_type", BuiltInParameter.DOOR_CONSTRUCTION_TYPE},
                    {"finish", BuiltInParameter.DOOR_FINISH},
                    {"depth", BuiltInParameter.FURNITURE_DEPTH},
                    {"height", BuiltInParameter.CASEWORK_HEIGHT},
                    {"width", BuiltInParameter.CASEWORK_WIDTH},
                    {"lining_thickness", BuiltInParameter.RBS_PIPE_LINING_THICKNESS_PARAM},
                    {"insulation_thickness", BuiltInParameter.RBS_PIPE_INSULATION_THICKNESS},
                    {"short_circuit_rating", BuiltInParameter.RBS_ELEC_SHORT_CIRCUIT_RATING_PARAM},
                    {"panel_name", BuiltInParameter.RBS_ELEC_PANEL_NAME},
                    {"mounting", BuiltInParameter.RBS_ELEC_MOUNTING},
                    {"modifications", BuiltInParameter.RBS_ELEC_MODIFICATIONS},
                    {"max_num1_pole_breakers", BuiltInParameter.RBS_ELEC_NO_1_POLE_BREAKER_SPACES},
                    {"mains", BuiltInParameter.RBS_ELEC_MAINS},
                    {"enclosure", BuiltInParameter.RBS_ELEC_ENCLOSURE},
                    {"distribution_system_types", BuiltInParameter.RBS_DISTRIBUTION_SYSTEM},
                    {"circuit_prefix_separator", BuiltInParameter.RBS_ELEC_CIRCUIT_PREFIX_SEPARATOR},
                    {"circuit_prefix", BuiltInParameter.RBS_ELEC_CIRCUIT_PREFIX},
                    {"apparent_load_phaseA", BuiltInParameter.RBS_ELEC_PANEL_SCHEDULE_PHASE_A_APPARENT_CURRENT},
                    {"apparent_load_phaseB", BuiltInParameter.RBS_ELEC_PANEL_SCHEDULE_PHASE_B_APPARENT_CURRENT},
                    {"apparent_load_phaseC", BuiltInParameter.RBS_ELEC_PANEL_SCHEDULE_PHASE_C_APPARENT_CURRENT},
                    {"circuit_namning", BuiltInParameter.RBS_ELEC_CIRCUIT_NAMING_SCHEME_PARAM},
                    {"voltage", BuiltInParameter.RBS_ELEC_VOLTAGE},
                    {"wattage", BuiltInParameter.SPACE_ELEC_LIGHTING_WATTAGE},
                    {"vent_connection", BuiltInParameter.RBS_PIPE_VENT_CONN_PARAM},
                    {"waste_connection", BuiltInParameter.RBS_PIPE_DRAIN_CONN_PARAM},
                    {"cw_connection", BuiltInParameter.RBS_PIPE_CW_CONN_PARAM},
                    {"hw_connection", BuiltInParameter.RBS_PIPE_HW_CONN_PARAM},
                    {"wfu", BuiltInParameter.RBS_FIXTURE_DFU_PARAM},
                    {"hwfu", BuiltInParameter.RBS_FIXTURE_HOT_WATER_FIXTURE_UNITS_PARAM},
                    {"cwfu", BuiltInParameter.RBS_FIXTURE_COLD_WATER_FIXTURE_UNITS_PARAM},
                    {"loss_method", BuiltInParameter.RBS_DUCT_FITTING_LOSS_METHOD_PARAM},
                    {"k_coefficient_table", BuiltInParameter.RBS_DUCT_FITTING_LOSS_COEFF_TABLE_PARAM},
                    {"k_coefficient", BuiltInParameter.RBS_DUCT_FITTING_LOSS_COEFF_PARAM},
                    {"planting_height", BuiltInParameter.PLANTING_PLANTING_HEIGHT},
                    {"foundation_length", BuiltInParameter.STRUCTURAL_FOUNDATION_WALL_LENGTH_PARAM},
                    {"foundation_width", BuiltInParameter.STRUCTURAL_FOUNDATION_WALL_WIDTH_PARAM},
                    {"foundation_thickness", BuiltInParameter.STRUCTURAL_FOUNDATION_WALL_THICKNESS_PARAM},
                    {"fire_rating", BuiltInParameter.DOOR_FIRE_RATING}
                };

        }
    }

    /// <summary>
    /// Each member forwards a single Revit API call or property read and passes its result back to
    /// the caller.
    /// </summary>
    internal class RevitAPIWrapper
    {
        /// <summary>
        /// Holds a Revit visual Asset through the typedef base; both constructors only forward to
        /// the base constructors.
        /// </summary>
        public class AssetWrapper : typedef<Autodesk.Revit.DB.Visual.Asset>
        {
            public AssetWrapper() : base() { }
            public AssetWrapper(Autodesk.Revit.DB.Visual.Asset value) : base(value) { }
        }

        /// <summary>
        /// Returns the Reference from ReferencePlane.GetReference.
        /// </summary>
        public static Autodesk.Revit.DB.Reference ReferenceOfReferencePlane(Autodesk.Revit.DB.ReferencePlane referencePlane)
        {
            return referencePlane.GetReference();
        }

        /// <summary>
        /// Returns the geometric plane from ReferencePlane.GetPlane.
        /// </summary>
        public static Autodesk.Revit.DB.Plane PlaneOfReferencePlane(Autodesk.Revit.DB.ReferencePlane referencePlane)
        {
            return referencePlane.GetPlane();
        }

        /// <summary>
        /// Reads the face's FaceNormal property.
        /// </summary>
        public static Autodesk.Revit.DB.XYZ NormalOfPlanarFace(Autodesk.Revit.DB.PlanarFace planarFace)
        {
            return planarFace.FaceNormal;
        }

        /// <summary>
        /// Builds the plane with the static Plane.CreateByNormalAndOrigin, taking the normal first
        /// and then the origin.
        /// </summary>
        public static Autodesk.Revit.DB.Plane CreatePlaneByNormalAndOrigin(Autodesk.Revit.Creation.Application creationApplication, Autodesk.Revit.DB.XYZ normal, Autodesk.Revit.DB.XYZ origin)
        {
            return Plane.CreateByNormalAndOrigin(normal, origin);
        }

        /// <summary>
        /// Passes the bytes and label to AssetInternalUtils.DeSerializeAsset and wraps the returned
        /// asset in a new AssetWrapper.
        /// </summary>
        public static AssetWrapper DeSerializeAsset(byte[] binaryStream, string referenceLabel)
        {
            return new RevitAPIWrapper.AssetWrapper(Autodesk.Revit.DB.Visual.AssetInternalUtils.DeSerializeAsset(binaryStream, referenceLabel));
        }
    }

}
