/*
 * Maps translator settings and property names onto Revit API values. One method converts the
 * requested IFC file version into a Revit IFCVersion and says whether it is supported. The other
 * builds a lookup from property names to Revit built-in parameters. Both are static and keep no
 * state, so they can be called in any order.
 */
using System.Collections.Generic;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using BuiltInParameter = Autodesk.Revit.DB.BuiltInParameter;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer
{
    class RevitAPISupport
    {
        /// <summary>
        /// Callers must test the returned bool before using revitIFCVersion, because the out value
        /// is only meaningful when the result is true.
        /// </summary>
        public static bool IFCFileVersionSupport(IFCExportSettings.IFCFileVersion ifcFileVersion, out Autodesk.Revit.DB.IFCVersion revitIFCVersion)
        {
            bool success = true;
            // The out parameter must be assigned on every path, so it starts at
            // default(IFCVersion); the two unsupported cases leave it there.
            revitIFCVersion = default(Autodesk.Revit.DB.IFCVersion);
            switch (ifcFileVersion)
            {
                case IFCExportSettings.IFCFileVersion.E_IFC4DTV:
                    revitIFCVersion = Autodesk.Revit.DB.IFCVersion.IFC4DTV;
                    break;
                case IFCExportSettings.IFCFileVersion.E_IFC4RV:
                    // Both of these variants have no Revit mapping here, so they report failure
                    // rather than fall back to IFC2x3.
                    success = false;
                    break;
                case IFCExportSettings.IFCFileVersion.E_IFC4RV_ADD1:
                    success = false;
                    break;
                // Any other value, including any value not listed above, becomes IFC2x3 and counts
                // as supported.
                default:
                    revitIFCVersion = Autodesk.Revit.DB.IFCVersion.IFC2x3;
                    break;
            }
            return success;
        }

        /// <summary>
        /// A new dictionary is built on each call, so a caller may add or remove entries without
        /// affecting other callers. Keys use the default case-sensitive string comparer, so a
        /// lookup must use the exact spelling and case shown, e.g. "Cost" rather than "cost". A
        /// duplicate key in this initializer would throw ArgumentException on every call.
        /// </summary>
        public static Dictionary<string, BuiltInParameter> GetPropertyNameToBuiltInParameterMap()
        {
            return new Dictionary<string, BuiltInParameter>()
            {
                { "description", BuiltInParameter.ALL_MODEL_DESCRIPTION },
                { "manufacturer", BuiltInParameter.ALL_MODEL_MANUFACTURER },
                { "model", BuiltInParameter.ALL_MODEL_MODEL },
                { "url", BuiltInParameter.ALL_MODEL_URL },
                { "Cost", BuiltInParameter.ALL_MODEL_COST },
                { "type_comments", BuiltInParameter.ALL_MODEL_TYPE_COMMENTS },
                { "max_flow", BuiltInParameter.RBS_MAX_FLOW },
                { "min_flow", BuiltInParameter.RBS_MIN_FLOW },
                { "construction_type", BuiltInParameter.DOOR_CONSTRUCTION_TYPE },
                { "finish", BuiltInParameter.DOOR_FINISH },
                { "depth", BuiltInParameter.GENERIC_DEPTH },
                { "height", BuiltInParameter.GENERIC_HEIGHT }, 
                { "width", BuiltInParameter.GENERIC_WIDTH }, 
                { "lining_thickness", BuiltInParameter.RBS_DUCT_LINING_THICKNESS_PARAM }, 
                { "insulation_thickness", BuiltInParameter.RBS_DUCT_INSULATION_THICKNESS_PARAM },
                { "short_circuit_rating", BuiltInParameter.RBS_ELEC_SHORT_CIRCUIT_RATING },
                { "panel_name", BuiltInParameter.RBS_ELEC_PANEL_NAME },
                { "mounting", BuiltInParameter.RBS_ELEC_MOUNTING },
                { "modifications", BuiltInParameter.RBS_ELEC_MODIFICATIONS },
                { "max_num1_pole_breakers", BuiltInParameter.RBS_ELEC_MAX_POLE_BREAKERS },
                { "mains", BuiltInParameter.RBS_ELEC_MAINS },
                { "enclosure", BuiltInParameter.RBS_ELEC_ENCLOSURE },
                { "distribution_system_types", BuiltInParameter.RBS_FAMILY_CONTENT_DISTRIBUTION_SYSTEM },
                { "circuit_prefix_separator", BuiltInParameter.RBS_ELEC_CIRCUIT_PREFIX_SEPARATOR },
                { "circuit_prefix", BuiltInParameter.RBS_ELEC_CIRCUIT_PREFIX },
                { "apparent_load_phaseA", BuiltInParameter.RBS_ELEC_APPARENT_LOAD_PHASEA },
                { "apparent_load_phaseB", BuiltInParameter.RBS_ELEC_APPARENT_LOAD_PHASEB },
                { "apparent_load_phaseC", BuiltInParameter.RBS_ELEC_APPARENT_LOAD_PHASEC },
                { "circuit_namning", BuiltInParameter.RBS_ELEC_CIRCUIT_NAMING },
                { "voltage", BuiltInParameter.RBS_ELEC_CIRCUIT_VOLTAGE_PARAM },
                { "wattage", BuiltInParameter.SPACE_ELEC_LIGHTING_WATTAGE },
                { "vent_connection", BuiltInParameter.RBS_FIXTURE_VENT_CONNECTION_POINT_SIZE_PARAM },
                { "waste_connection", BuiltInParameter.RBS_FIXTURE_WASTE_CONNECTION_POINT_SIZE_PARAM },
                { "cw_connection", BuiltInParameter.RBS_FIXTURE_CW_CONNECTION_POINT_SIZE_PARAM },
                { "hw_connection", BuiltInParameter.RBS_FIXTURE_HW_CONNECTION_POINT_SIZE_PARAM },
                { "wfu", BuiltInParameter.RBS_PIPE_WFU_PARAM },
                { "hwfu", BuiltInParameter.RBS_PIPE_HWFU_PARAM },
                { "cwfu", BuiltInParameter.RBS_PIPE_CWFU_PARAM },
                { "loss_method", BuiltInParameter.RBS_PIPE_FITTING_FRICTION_PARAM },
                { "k_coefficient_table", BuiltInParameter.RBS_PIPE_FITTING_REPRESENTATION_PARAM },
                { "k_coefficient", BuiltInParameter.RBS_PIPE_FITTING_K_PARAM },
                { "planting_height", BuiltInParameter.RBS_PLANTING_POT_SIZE_HEIGHT_PARAM },
                { "foundation_length", BuiltInParameter.STRUCTURAL_FOUNDATION_LENGTH },
                { "foundation_width", BuiltInParameter.STRUCTURAL_FOUNDATION_WIDTH },
                { "fire_rating", BuiltInParameter.DOOR_FIRE_RATING }
            };
        }
    }
}
