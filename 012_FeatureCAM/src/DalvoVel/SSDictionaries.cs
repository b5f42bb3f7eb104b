/*
 * Fills one key/value dictionary for each operation in a setup, visiting each feature's operations
 * in order and appending a new Operation to that setup's list for each one. Values come from the
 * feature, from the operation's properties and from attribute lookups by ID. They are turned into
 * strings and stored under "{operation.*}" placeholder keys through SSUtil.SetDictValue. Most
 * attribute keys are written only when OperationAttributeValid accepts the value. Some keys are
 * read back or removed by later steps in the same pass, so the order of steps matters. Last, the
 * operation's tool is matched by name against the shared tools dictionaries, and their "{tool.*}"
 * values are copied under "{operation.tool_*}" keys.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using FeatureCAM;

namespace DalvoVel
{
    internal partial class SSDictionaries
    {
        /// <summary>
        /// setupIndex selects the entry in setups whose operations list receives the results.
        /// Operations are numbered across all features of the setup, so the count does not restart
        /// for each feature. The tools dictionaries need to be filled before this runs, or the tool
        /// values at the end of each operation are not copied.
        /// </summary>
        private void BuildOperationDictionary(IFMSetup setup, int setupIndex)
        {
            FMFeatures features = setup.Features;
            // Running index into the setup's operations list. It points at the Operation just
            // added only if that list was empty when the method started.
            int opIndex = 0;

            for (int i = 0; i < features.Count; ++i)
            {
                // FeatureCAM collections are indexed from 1, hence i + 1. The cast gives access to
                // the feature's name, type, bounding box and user attributes, which are read below
                // for each of its operations.
                FMFeature feature = (FMFeature)features.Item(i + 1);

                FMOperations ops = feature.Operations;
                for (int j = 0; j < ops.Count; ++j)
                {
                    //create new operation for setup
                    setups[setupIndex].operations.Add(new DalvoVel.Operation());

                    // Also indexed from 1, like the features collection.
                    IFMOperation fOp = ops.Item(j + 1);

                    //get dictionary reference from operation vars
                    Dictionary<string, string> opVars = setups[setupIndex].operations[opIndex].mappings;
                    // Incremented right after the lookup. The index used above is therefore
                    // 0-based, while the value written as {operation.number} below is 1-based: the
                    // third operation of the setup gets "3".
                    opIndex++;

                    //feature name attribute
                    SSUtil.SetDictValue(opVars, "{operation.feature_name}", feature.Name);

                    //feature type attribute
                    tagFMFeatureType fType;
                    feature.GetFeatureType(out fType);
                    // The feature-type enum is turned into display text through the
                    // operationFeatureTypeMappings table. fType is kept because the drill-cycle
                    // step near the end reads it again.
                    string fTypeString = SSUtil.GetDictValue<tagFMFeatureType>(operationFeatureTypeMappings, fType);
                    SSUtil.SetDictValue(opVars, "{operation.feature_type}", fTypeString);

                    // Feed and speed below are rounded to four decimals before conversion, so
                    // 12.345678 is stored as "12.3457".
                    FMToolMaps tMaps = SSUtil.fc.ActiveDocument.ToolMaps;

                    //operation number
                    SSUtil.SetDictValue(opVars, "{operation.number}", opIndex.ToString());

                    //get operation name
                    SSUtil.SetDictValue(opVars, "{operation.name}", GetOperationName(fOp));

                    //feed
                    SSUtil.SetDictValue(opVars, "{operation.feed}", Math.Round(fOp.Feed, 4).ToString());

                    //speed
                    SSUtil.SetDictValue(opVars, "{operation.speed}", Math.Round(fOp.Speed, 4).ToString());

                    //get operation type
                    tagFMAttributeFeatureType aFType;
                    tagFMAttributeOperationType aOpType;
                    fOp.GetOperationType(out aFType, out aOpType);

                    //machining time
                    string cTimeStr = fOp.MachTimeString;
                    // The time key is written only when the operation returns a string, so a null
                    // leaves {operation.time} unset.
                    if (cTimeStr != null)
                        SSUtil.SetDictValue(opVars, "{operation.time}", cTimeStr);

                    //operation comment
                    string comment = feature.get_UserAttribute("NCmt");
                    // Comes from the feature's "NCmt" user attribute. It is shared by every
                    // operation of the feature, and a null result leaves the key absent.
                    if (comment != null)
                        SSUtil.SetDictValue(opVars, "{operation.comment}", comment);

                    //depth text
                    SSUtil.SetDictValue(opVars, "{operation.depth}", fOp.DepthText.ToString());

                    //actual depth
                    dynamic sddOp = fOp[tagFMAttributeId.eAID_SurfaceFinishLeaveAllowance];

                    // sddOp is dynamic so that the cast and sign change below work on whatever
                    // value the attribute returns. When it is valid, the allowance and the depth
                    // minus the allowance are both stored. Otherwise actual_depth falls back to
                    // the plain depth text.
                    if (OperationAttributeValid(sddOp))
                    {
                        SSUtil.SetDictValue(opVars, "{operation.surface_finish_leave_allowance}", sddOp.ToString());

                        // Example: a depth of 10 and an allowance of 0.5 give an actual depth of
                        // 9.5.
                        double d = (double)fOp.Depth;
                        d -= (double)sddOp;

                        SSUtil.SetDictValue(opVars, "{operation.actual_depth}", d.ToString());
                    }
                    else
                        SSUtil.SetDictValue(opVars, "{operation.actual_depth}", fOp.DepthText.ToString());

                    //ZAN depth
                    double fMinZ, fMaxZ;
                    // Only the two Z extents of the world-space bounding box are kept. The X and Y
                    // outputs are discarded.
                    feature.BoundingBox(out _, out _, out fMinZ, out _, out _, out fMaxZ, tagFMCoordinateSpace.eCS_World);
                    // Takes the smaller of the two Z values, so the result does not depend on the
                    // order in which they are reported.
                    double minZ = fMinZ < fMaxZ ? fMinZ : fMaxZ;   //min Z
                    // Reuses the allowance that was already written to the dictionary and
                    // subtracted above. Changing its sign here therefore affects only the zan
                    // depth.
                    if (OperationAttributeValid(sddOp))
                    {
                        //find zan depth from bounding box
                        if (minZ < 0)
                            sddOp *= -1;
                        // Example: minZ of -5 and an allowance of 0.2 give -5 - (-0.2) = -4.8. A
                        // minZ of 3 with the same allowance gives 2.8. In both cases the result
                        // moves toward zero by the allowance.
                        double zanDepth = minZ - (double)sddOp;
                        SSUtil.SetDictValue(opVars, "{operation.zan_depth}", zanDepth.ToString());
                    }

                    //setup depth
                    string setupDepthMax = feature.get_UserAttribute("OpSetupDepth");
                    // Both user attributes are used as raw text. If either is null, the
                    // concatenation below leaves only the spacing and the unit, such as " mm".
                    string setupHeightMax = feature.get_UserAttribute("OpSetupHeight");
                    string setupUnits = "";
                    // The unit is inferred from the depth text stored earlier: text containing
                    // "in." gives inches, and anything else gives millimetres. This step needs
                    // {operation.depth} to have been set above.
                    if (SSUtil.GetDictValue(opVars, "{operation.depth}").Contains("in."))
                        setupUnits = "in.";
                    else
                        setupUnits = "mm";
                    // A feature name containing "times" (case-sensitive) gets a "Max: " prefix on
                    // both values, as in "Max: 2.5 in.". Any other name gets only the value and
                    // the unit.
                    if (SSUtil.GetDictValue(opVars, "{operation.feature_name}").Contains("times"))
                    {
                        SSUtil.SetDictValue(opVars, "{operation.setup_depth}", "Max: " + setupDepthMax + " " + setupUnits);
                        SSUtil.SetDictValue(opVars, "{operation.setup_height}", "Max: " + setupHeightMax + " " + setupUnits);
                    }
                    else
                    {
                        SSUtil.SetDictValue(opVars, "{operation.setup_depth}", setupDepthMax + " " + setupUnits);
                        SSUtil.SetDictValue(opVars, "{operation.setup_height}", setupHeightMax + " " + setupUnits);
                    }

                    //rough Z increment (depth of cut)
                    object sddOp_od = fOp[tagFMAttributeId.eAID_RoughZIncrement];
                    // From here each attribute follows one pattern: it is read by ID and written
                    // under its key only when OperationAttributeValid accepts it. A missing key
                    // later means the attribute did not pass that check for this operation.
                    if (OperationAttributeValid(sddOp_od))
                        SSUtil.SetDictValue(opVars, "{operation.depth_of_cut}", sddOp_od.ToString());

                    //turn rough depth of cut
                    object sddOp_dc = fOp[tagFMAttributeId.eAID_TurnRoughDOC];
                    // The turning and groove depth-of-cut values go to separate keys from the
                    // milling depth of cut above. An operation can carry any mix of them.
                    if (OperationAttributeValid(sddOp_dc))
                        SSUtil.SetDictValue(opVars, "{operation.turn_depth_of_cut}", sddOp_dc.ToString());

                    //turn rough groove depth of cut
                    object sddOp_gdc = fOp[tagFMAttributeId.eAID_TurnGrvRoughDOC];
                    if (OperationAttributeValid(sddOp_gdc))
                        SSUtil.SetDictValue(opVars, "{operation.turn_groove_depth_of_cut}", sddOp_gdc.ToString());

                    //cutter comp
                    if (CutterCompState(fOp, feature))
                        SSUtil.SetDictValue(opVars, "{operation.cutter_comp}", "Y");
                    else
                        SSUtil.SetDictValue(opVars, "{operation.cutter_comp}", "N");

                    //stepover
                    object sddOp_st = fOp[tagFMAttributeId.eAID_Stepover];
                    // Three stepover attributes are stored under separate keys and are not merged,
                    // so the key that appears depends on which attribute the operation accepts.
                    if (OperationAttributeValid(sddOp_st))
                        SSUtil.SetDictValue(opVars, "{operation.stepover}", sddOp_st.ToString());

                    //mill stepover
                    object sddOp_mst = fOp[tagFMAttributeId.eAID_MillStepover];
                    if (OperationAttributeValid(sddOp_mst))
                        SSUtil.SetDictValue(opVars, "{operation.mill_stepover}", sddOp_mst.ToString());

                    //surface rough stepover
                    object sddOp_sfst = fOp[tagFMAttributeId.eAID_SurfaceRoughStepover];
                    if (OperationAttributeValid(sddOp_sfst))
                        SSUtil.SetDictValue(opVars, "{operation.surface_rough_stepover}", sddOp_sfst.ToString());

                    //Face finish allowance
                    object sddOp_ff = fOp[tagFMAttributeId.eAID_FaceFinishAllowance];
                    if (OperationAttributeValid(sddOp_ff))
                        SSUtil.SetDictValue(opVars, "{operation.face_finish_allowance}", sddOp_ff.ToString());

                    //Semi finish allowance
                    object sddOp_sf = fOp[tagFMAttributeId.eAID_SemiFinishAllowance];
                    if (OperationAttributeValid(sddOp_sf))
                        SSUtil.SetDictValue(opVars, "{operation.semi_finish_allowance}", sddOp_sf.ToString());

                    //Bottom finish allowance
                    object sddOp_bf = fOp[tagFMAttributeId.eAID_FinishBottom];
                    // The bottom finish allowance is looked up only when the FinishBottom
                    // attribute itself passes validation.
                    if (OperationAttributeValid(sddOp_bf))
                    {
                        object sddOp_bf_a = fOp[tagFMAttributeId.eAID_BottomFinishAllowance];
                        if (OperationAttributeValid(sddOp_bf_a))
                            SSUtil.SetDictValue(opVars, "{operation.bottom_finish_allowance}", sddOp_bf_a.ToString());
                    }

                    //Do Semi finish
                    object sddOp_dsf = fOp[tagFMAttributeId.eAID_DoSemiFinish];
                    // When semi finishing also passes, the bottom semi-finish allowance is written
                    // to the same {operation.bottom_finish_allowance} key. It replaces the value
                    // written just above, so the semi-finish allowance wins when both are present.
                    if (OperationAttributeValid(sddOp_dsf) && OperationAttributeValid(sddOp_bf))
                    {
                        object sddOp_bsf = fOp[tagFMAttributeId.eAID_BottomSemiFinishAllowance];
                        if (OperationAttributeValid(sddOp_bsf))
                            SSUtil.SetDictValue(opVars, "{operation.bottom_finish_allowance}", sddOp_bsf.ToString());
                    }

                    //Finish allowance
                    object sddOp_fin = fOp[tagFMAttributeId.eAID_FinishAllowance];
                    if (OperationAttributeValid(sddOp_fin))
                        SSUtil.SetDictValue(opVars, "{operation.finish_allowance}", sddOp_fin.ToString());

                    //Thread mill finish allowance
                    object sddOp_tm = fOp[tagFMAttributeId.eAID_ThdMillFinishAllowance];
                    if (OperationAttributeValid(sddOp_tm))
                        SSUtil.SetDictValue(opVars, "{operation.thread_mill_finish_allowance}", sddOp_tm.ToString());

                    //surface rough offset
                    object sddOp_srof3d = fOp[tagFMAttributeId.eAID_SurfaceRoughOffset3D];
                    if (OperationAttributeValid(sddOp_srof3d))
                        SSUtil.SetDictValue(opVars, "{operation.surface_rough_offset}", sddOp_srof3d.ToString());

                    //surface rough axial offset
                    object sddOp_srafst2 = fOp[tagFMAttributeId.eAID_SurfaceRoughAxialOffset3D];
                    if (OperationAttributeValid(sddOp_srafst2))
                        SSUtil.SetDictValue(opVars, "{operation.surface_rough_axial_offset}", sddOp_srafst2.ToString());

                    //Z start
                    object z1 = fOp[tagFMAttributeId.eAID_ZStart];
                    // Z start and Z end are stored independently, so either one can appear without
                    // the other.
                    if (OperationAttributeValid(z1))
                        SSUtil.SetDictValue(opVars, "{operation.z_start}", z1.ToString());

                    //Z end
                    object z2 = fOp[tagFMAttributeId.eAID_ZEnd];
                    if (OperationAttributeValid(z2))
                        SSUtil.SetDictValue(opVars, "{operation.z_end}", z2.ToString());

                    //surface finish axial offset
                    object sdd_ZI = fOp[tagFMAttributeId.eAID_SurfaceFinishAxialOffset3D];
                    if (OperationAttributeValid(sdd_ZI))
                        SSUtil.SetDictValue(opVars, "{operation.surface_finish_axial_offset}", sdd_ZI.ToString());

                    //finish Z increment
                    dynamic sdd_FZI = fOp[tagFMAttributeId.eAID_FinishZIncrement];
                    // This value is checked directly against null and a fixed constant rather than
                    // through OperationAttributeValid. A value equal to that constant is not
                    // stored.
                    if (sdd_FZI != null && sdd_FZI != 4.253529586511731e+37)
                        SSUtil.SetDictValue(opVars, "{operation.finish_z_increment}", sdd_FZI.ToString());

                    //face Z increment
                    dynamic sdd_ZIF = fOp[tagFMAttributeId.eAID_FaceZIncrement];
                    // Uses the same null and constant check as the finish Z increment above.
                    if (sdd_ZIF != null && sdd_ZIF != 4.253529586511731e+37)
                    {
                        SSUtil.SetDictValue(opVars, "{operation.face_z_increment}", sdd_ZIF.ToString());
                        // A stored face Z increment replaces the rough depth of cut: the
                        // {operation.depth_of_cut} key written earlier from RoughZIncrement is
                        // removed. This step must stay after that earlier one for the removal to
                        // have any effect.
                        if (opVars.ContainsKey("{operation.depth_of_cut}"))
                            opVars.Remove("{operation.depth_of_cut}");
                    }

                    //finish leave allowance
                    object sdd_FLA = fOp[tagFMAttributeId.eAID_FinishLeaveAllowance];
                    // The finish leave allowance is stored under the side_leave_allowance key,
                    // alongside the bottom leave allowance that follows.
                    if (OperationAttributeValid(sdd_FLA))
                        SSUtil.SetDictValue(opVars, "{operation.side_leave_allowance}", sdd_FLA.ToString());

                    //bottom leave allowance
                    object sdd_BLA = fOp[tagFMAttributeId.eAID_BottomLeaveAllowance];
                    if (OperationAttributeValid(sdd_BLA))
                        SSUtil.SetDictValue(opVars, "{operation.bottom_leave_allowance}", sdd_BLA.ToString());

                    //surface finish Z increment
                    object sdd_ZIFR = fOp[tagFMAttributeId.eAID_SurfaceFinishZIncrement];
                    if (OperationAttributeValid(sdd_ZIFR))
                        SSUtil.SetDictValue(opVars, "{operation.surface_finish_z_increment}", sdd_ZIFR.ToString());

                    //surface rough Z increment
                    object sdd_ZIR = fOp[tagFMAttributeId.eAID_SurfaceRoughZIncrement];
                    if (OperationAttributeValid(sdd_ZIR))
                        SSUtil.SetDictValue(opVars, "{operation.surface_rough_z_increment}", sdd_ZIR.ToString());


                    //drill cycle type
                    if (fType != tagFMFeatureType.eFT_TurnTransfer && fType != tagFMFeatureType.eFT_Cutoff)
                    {
                        // The hole cycle type is read only for features other than turn-transfer
                        // and cutoff. Its enum value is converted to text by
                        // GetDrillCycleTypeString.
                        dynamic sddOp_PT = fOp[tagFMAttributeId.eAID_HoleCycleType];
                        if (OperationAttributeValid(sddOp_PT))
                            SSUtil.SetDictValue(opVars, "{operation.drill_cycle_type}", GetDrillCycleTypeString((tagFMHoleCycles)sddOp_PT));
                    }

                    //drill peck depth
                    object p1 = fOp[tagFMAttributeId.eAID_PeckDepth];
                    // The three peck values are checked and stored independently, so any subset of
                    // the peck keys can be present.
                    if (OperationAttributeValid(p1))
                        SSUtil.SetDictValue(opVars, "{operation.drill_peck_depth}", p1.ToString());

                    object p2 = fOp[tagFMAttributeId.eAID_PeckDepth2];
                    if (OperationAttributeValid(p2))
                        SSUtil.SetDictValue(opVars, "{operation.drill_peck_depth2}", p2.ToString());

                    object p3 = fOp[tagFMAttributeId.eAID_MinPeck];
                    if (OperationAttributeValid(p3))
                        SSUtil.SetDictValue(opVars, "{operation.drill_min_peck}", p3.ToString());

                    // Reads the same BottomLeaveAllowance attribute as the bottom_leave_allowance
                    // key above. When it is valid, both keys hold the same text.
                    object la1 = fOp[tagFMAttributeId.eAID_BottomLeaveAllowance];
                    if (OperationAttributeValid(la1))
                        SSUtil.SetDictValue(opVars, "{operation.boundary_curve_allowance}", la1.ToString());


                    //applying tool param to operation
                    BuildToolMapMappings(opVars, fOp);

                    // BuildToolMapMappings runs first on the same dictionary. Then each tool
                    // dictionary in tools whose {tool.name} equals the operation tool's name is
                    // copied over. If several match, the last one's values remain. With no match,
                    // this loop adds no tool_* keys.
                    foreach (Dictionary<string, string> tmd in tools)
                    {
                        if (tmd.ContainsKey("{tool.name}") && tmd["{tool.name}"].Equals(fOp.Tool.Name))
                        {
                            //add tooling parameters
                            SSUtil.SetDictValue(opVars, "{operation.tool_number}", SSUtil.GetDictValue(tmd, "{tool.number}"));
                            // Each {tool.X} value is copied to {operation.tool_X} through
                            // SSUtil.GetDictValue. The names line up one to one, so a new tool key
                            // needs a matching line here to appear on operations.
                            SSUtil.SetDictValue(opVars, "{operation.tool_name}", SSUtil.GetDictValue(tmd, "{tool.name}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_diameter}", SSUtil.GetDictValue(tmd, "{tool.diameter}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_exposed_length}", SSUtil.GetDictValue(tmd, "{tool.exposed_length}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_length}", SSUtil.GetDictValue(tmd, "{tool.length}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_material}", SSUtil.GetDictValue(tmd, "{tool.material}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_finish}", SSUtil.GetDictValue(tmd, "{tool.finish}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_shank_diameter}", SSUtil.GetDictValue(tmd, "{tool.shank_diameter}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_body_diameter}", SSUtil.GetDictValue(tmd, "{tool.body_diameter}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_tip_radius}", SSUtil.GetDictValue(tmd, "{tool.tip_radius}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_overall_length}", SSUtil.GetDictValue(tmd, "{tool.overall_length}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_inner_diameter}", SSUtil.GetDictValue(tmd, "{tool.inner_diameter}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_outer_diameter}", SSUtil.GetDictValue(tmd, "{tool.outer_diameter}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_flutes}", SSUtil.GetDictValue(tmd, "{tool.flutes}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_pilot_diameter}", SSUtil.GetDictValue(tmd, "{tool.pilot_diameter}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_pilot_length}", SSUtil.GetDictValue(tmd, "{tool.pilot_length}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_end_radius}", SSUtil.GetDictValue(tmd, "{tool.end_radius}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_effective_diameter}", SSUtil.GetDictValue(tmd, "{tool.effective_diameter}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_teeth}", SSUtil.GetDictValue(tmd, "{tool.teeth}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_number_of_inserts}", SSUtil.GetDictValue(tmd, "{tool.number_of_inserts}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_taper}", SSUtil.GetDictValue(tmd, "{tool.taper}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_radius}", SSUtil.GetDictValue(tmd, "{tool.radius}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_spot_tip_angle}", SSUtil.GetDictValue(tmd, "{tool.spot_tip_angle}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_min_pitch}", SSUtil.GetDictValue(tmd, "{tool.min_pitch}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_max_pitch}", SSUtil.GetDictValue(tmd, "{tool.max_pitch}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_holder}", SSUtil.GetDictValue(tmd, "{tool.holder}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_insert_length}", SSUtil.GetDictValue(tmd, "{tool.insert_length}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_arbor_tip_length}", SSUtil.GetDictValue(tmd, "{tool.arbor_tip_length}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_body_length}", SSUtil.GetDictValue(tmd, "{tool.body_length}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_comment}", SSUtil.GetDictValue(tmd, "{tool.comment}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_holder_orientation}", SSUtil.GetDictValue(tmd, "{tool.holder_orientation}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_details}", SSUtil.GetDictValue(tmd, "{tool.details}"));
                            SSUtil.SetDictValue(opVars, "{operation.tool_details_plain}", SSUtil.GetDictValue(tmd, "{tool.details_plain}"));
                            // The image and details keys are copied like the numeric ones, as
                            // whatever text the tool dictionary holds.
                            SSUtil.SetDictValue(opVars, "{operation.tool_image}", SSUtil.GetDictValue(tmd, "{tool.image}"));
                        }
                    }
                }
            }
        }
    }
}
