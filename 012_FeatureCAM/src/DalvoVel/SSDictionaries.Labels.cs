/*
 * Turns FeatureCAM enum values, tools and operations into readable text for the partial
 * SSDictionaries class. Two builder methods fill shared lookup tables:
 * operationFeatureTypeMappings, keyed by feature type, and toolDetailLabelMappings, keyed by
 * brace-wrapped tool placeholders with colon-ended labels. Four getters translate one value each
 * time they are called: drill cycle, coolant type, turning-holder orientation and the operation's
 * feature/operation flags. Each getter falls back to a fixed string when nothing matches. The
 * tables must be built before anything reads them, and GetOperationName is the only method here
 * that builds its answer from several flag tests.
 */
namespace DalvoVel
{
    internal partial class SSDictionaries
    {
        /// <summary>
        /// Fills operationFeatureTypeMappings with one display label per FeatureCAM feature type,
        /// 33 entries in all. Entries are inserted through Add directly, unlike the tool-label
        /// table, which goes through SSUtil.SetDictValue. Each key here is a distinct enum member,
        /// so one pass inserts each key once. Whether calling the method a second time on an
        /// already filled dictionary is accepted depends on that dictionary's Add, not on anything
        /// in this method.
        /// </summary>
        private void BuildFeatureTypeMappings()
        {
            // Labels are the enum member name without its eFT_ prefix, with words split by spaces.
            // A few are spelled out rather than copied, such as PtList becoming "Point List" and
            // Rect becoming "Rectangular".
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_BarFeed, "Bar Feed");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Boss, "Boss");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Chamfer, "Chamfer");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Cutoff, "Cutoff");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Face, "Face");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_FaceTurn, "Face Turn");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Groove, "Groove");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_GrooveTurn, "Groove Turn");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Group, "Group");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Hole, "Hole");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_HoleTurn, "Hole Turn");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_LinearPattern, "Linear Pattern");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Pocket, "Pocket");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_ProgramStop, "Program Stop");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_PtListPattern, "Point List Pattern");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_RadialPattern, "Radial Pattern");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_RectPattern, "Rectangular Pattern");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_RectPocket, "Rectangular Pocket");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Round, "Round");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Side, "Side");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Slot, "Slot");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_StepBore, "Step Bore");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Subspindle, "Subspindle");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_SurfaceMill, "Surface Mill");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Thread, "Thread");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_ThreadMill, "Thread Mill");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Turn_Bore, "Turn Bore");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_TurnTransfer, "Turn Transfer");
            // The unknown feature type gets its own label as well. A lookup for
            // eFT_UnknownFeatureType therefore finds an entry like any other type instead of
            // needing a separate fallback.
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_UnknownFeatureType, "Unknown Feature Type");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_UserFeatureMill, "User Feature Mill");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_UserFeatureTurn, "User Feature Turn");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_UserFeatureWire, "User Feature Wire");
            operationFeatureTypeMappings.Add(FeatureCAM.tagFMFeatureType.eFT_Wire, "Wire");
        }

        /// <summary>
        /// Fills toolDetailLabelMappings. Each key is a brace-wrapped placeholder of the form
        /// {tool.xxx}, and each value is the caption shown for it, ending in a colon so a value can
        /// follow directly. All 32 keys are distinct, and every write goes through
        /// SSUtil.SetDictValue rather than calling the dictionary itself.
        /// </summary>
        private void BuildToolDetailLabelMappings()
        {
            // The captions do not always repeat the placeholder word for word. For example,
            // {tool.teeth} becomes "Number of Teeth:" and {tool.min_pitch} becomes "Minimum
            // Pitch:", so the caption text cannot be derived from the key.
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.name}", "Tool Name:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.diameter}", "Tool Diameter:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.exposed_length}", "Exposed Length:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.length}", "Length:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.material}", "Tool Material:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.finish}", "Tool Finish:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.shank_diameter}", "Shank Diameter:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.tip_radius}", "Tip Radius:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.overall_length}", "Overall Length:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.inner_diameter}", "Inner Diameter:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.outer_diameter}", "Outer Diameter:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.flutes}", "Flutes:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.pilot_diameter}", "Pilot Diameter:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.pilot_length}", "Pilot Length:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.end_radius}", "End Radius:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.effective_diameter}", "Effective Diameter:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.teeth}", "Number of Teeth:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.number_of_inserts}", "Number of Inserts:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.taper}", "Taper:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.radius}", "Radius:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.spot_tip_angle}", "Spot Tip Angle:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.threads}", "Threads:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.min_pitch}", "Minimum Pitch:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.max_pitch}", "Maximum Pitch:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.setup_max_depth}", "Setup Maximum Depth:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.holder}", "Holder:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.insert_length}", "Insert Length:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.arbor_tip_length}", "Arbor Tip Length:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.body_length}", "Body Length:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.body_diameter}", "Body Diameter:");
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.comment}", "Comment:");
            // This is the last entry. Its caption sits next to whatever text the caller supplies
            // for the value, for example a string from GetCoolantOverride if that is what the
            // caller uses.
            SSUtil.SetDictValue(toolDetailLabelMappings, "{tool.coolant_override}", "Coolant Override:");
        }

        /// <summary>
        /// Maps a hole-cycle enum value to a fixed display name with a switch. There is no table
        /// and no state, so the result depends only on the argument. Twelve cycles have their own
        /// names.
        /// </summary>
        private string GetDrillCycleTypeString(FeatureCAM.tagFMHoleCycles drillCycle)
        {
            switch (drillCycle)
            {
                case FeatureCAM.tagFMHoleCycles.eHC_Drill:
                    return "Drill";
                case FeatureCAM.tagFMHoleCycles.eHC_SpotFace:
                    return "Spot Face";
                case FeatureCAM.tagFMHoleCycles.eHC_DeepHole:
                    return "Deep Hole";
                case FeatureCAM.tagFMHoleCycles.eHC_Tap:
                    return "Tap";
                case FeatureCAM.tagFMHoleCycles.eHC_ChipBreak:
                    return "Chip Break";
                // The three ream variants keep their enum suffixes FDF, FF and FSR as written, and
                // are not expanded into words.
                case FeatureCAM.tagFMHoleCycles.eHC_ReamFDF:
                    return "Ream FDF";
                case FeatureCAM.tagFMHoleCycles.eHC_ReamFF:
                    return "Ream FF";
                case FeatureCAM.tagFMHoleCycles.eHC_ReamFSR:
                    return "Ream FSR";
                case FeatureCAM.tagFMHoleCycles.eHC_BoreNoDrag:
                    return "Bore No Drag";
                case FeatureCAM.tagFMHoleCycles.eHC_BackBore:
                    return "Back Bore";
                case FeatureCAM.tagFMHoleCycles.eHC_BoreFDSJ:
                    return "Bore FDSJ";
                case FeatureCAM.tagFMHoleCycles.eHC_RevTap:
                    return "Rev Tap";
                // Any cycle not listed above, including values added to the enum later, comes back
                // as "None". The method never throws and never returns null.
                default:
                    return "None";
            }
        }

        /// <summary>
        /// Maps a coolant enum value to display text with a switch, giving twelve named cases plus
        /// a fallback. Like the drill-cycle lookup, it reads no fields and changes no state.
        /// </summary>
        private string GetCoolantOverride(FeatureCAM.tagFMCoolantType coolantType)
        {
            switch (coolantType)
            {
                // Three results describe "no coolant" in different ways and stay distinct.
                // eCT_NoOverride gives "No Override", eCT_CoolantOff gives "Coolant Off", and any
                // unlisted value falls through to the default "No Coolant".
                case FeatureCAM.tagFMCoolantType.eCT_NoOverride:
                    return "No Override";
                case FeatureCAM.tagFMCoolantType.eCT_Mist:
                    return "Mist";
                case FeatureCAM.tagFMCoolantType.eCT_Flood:
                    return "Flood";
                case FeatureCAM.tagFMCoolantType.eCT_CoolantOff:
                    return "Coolant Off";
                // Coolant3 through Coolant10 become "Coolant N", with the number taken from the
                // enum member name. There is no case for 1 or 2.
                case FeatureCAM.tagFMCoolantType.eCT_Coolant3:
                    return "Coolant 3";
                case FeatureCAM.tagFMCoolantType.eCT_Coolant4:
                    return "Coolant 4";
                case FeatureCAM.tagFMCoolantType.eCT_Coolant5:
                    return "Coolant 5";
                case FeatureCAM.tagFMCoolantType.eCT_Coolant6:
                    return "Coolant 6";
                case FeatureCAM.tagFMCoolantType.eCT_Coolant7:
                    return "Coolant 7";
                case FeatureCAM.tagFMCoolantType.eCT_Coolant8:
                    return "Coolant 8";
                case FeatureCAM.tagFMCoolantType.eCT_Coolant9:
                    return "Coolant 9";
                case FeatureCAM.tagFMCoolantType.eCT_Coolant10:
                    return "Coolant 10";
                // The default string differs from every named case. A caller can therefore tell an
                // unmapped coolant value apart from an explicit override setting.
                default:
                    return "No Coolant";
            }
        }

        /// <summary>
        /// Gives the turning-holder orientation code of a tool as a two-letter string, such as
        /// "NE". Only lathe tools and thread tools have a HolderOrientation the method reads. Every
        /// other tool, and any orientation value not in the switch, gives "None".
        /// </summary>
        private string GetHolderOrientation(FeatureCAM.IFMTool tool)
        {
            // The lathe-tool test runs first. An object that implements both IFMLatheTool and
            // IFMThreadTool is therefore read through the lathe interface, and the thread branch
            // is never reached for it.
            if (tool is FeatureCAM.IFMLatheTool)
            {
                switch (((FeatureCAM.IFMLatheTool)tool).HolderOrientation)
                {
                    // Each code is the enum member name without its eTHO_ prefix. For example,
                    // eTHO_SW returns "SW".
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_EN:
                        return "EN";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_ES:
                        return "ES";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_NE:
                        return "NE";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_NW:
                        return "NW";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_SE:
                        return "SE";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_SW:
                        return "SW";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_WN:
                        return "WN";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_WS:
                        return "WS";
                    default:
                        return "None";
                }
            }
            else if (tool is FeatureCAM.IFMThreadTool)
            {
                // This switch uses the same eight-entry table as the lathe branch. Any change to
                // the codes has to be made in both places to keep the two tool kinds consistent.
                switch (((FeatureCAM.IFMThreadTool)tool).HolderOrientation)
                {
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_EN:
                        return "EN";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_ES:
                        return "ES";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_NE:
                        return "NE";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_NW:
                        return "NW";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_SE:
                        return "SE";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_SW:
                        return "SW";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_WN:
                        return "WN";
                    case FeatureCAM.tagFMTurnHolderOrientation.eTHO_WS:
                        return "WS";
                    default:
                        return "None";
                }
            }
            else
            {
                // Tools that are neither lathe nor thread tools, such as mills, reach this branch.
                // They have no holder orientation to report.
                return "None";
            }
        }

        /// <summary>
        /// Builds a readable operation name from the two flag values that
        /// operation.GetOperationType returns through out parameters. The feature flags pick one of
        /// three branches: hole, wire EDM, or everything else. Inside each branch the operation
        /// flags are tested in a fixed order, and the first match wins. A test counts as a match
        /// only when all bits of the flag are set.
        /// </summary>
        private string GetOperationName(FeatureCAM.IFMOperation operation)
        {
            FeatureCAM.tagFMAttributeFeatureType FeatureType;
            FeatureCAM.tagFMAttributeOperationType OperationType;

            // This is the fallback result. It is returned unchanged when a hole or wire feature
            // has none of the operation flags tested in its branch.
            string OpName = "None Found";
            // Both flag values are filled in by this call, so every test below reads only these
            // locals and never the operation object again.
            operation.GetOperationType(out FeatureType, out OperationType);

            // The hole test comes before the wire EDM test. If FeatureType carries both bits, the
            // operation is named as a hole operation.
            if ((FeatureType & FeatureCAM.tagFMAttributeFeatureType.eAT_Hole) == FeatureCAM.tagFMAttributeFeatureType.eAT_Hole)
            {
                // Only the first matching flag is used, in the order written. For example,
                // OperationType with both Rough and Bore set yields "Twist Drill", because the
                // Rough test comes first. The same flag bits give different words here than in the
                // other branches, for example Taper gives "Pilot Drill".
                if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Rough) == FeatureCAM.tagFMAttributeOperationType.eAT_Rough)
                {
                    OpName = "Twist Drill";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Finish) == FeatureCAM.tagFMAttributeOperationType.eAT_Finish)
                {
                    OpName = "Spot Drill";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Taper) == FeatureCAM.tagFMAttributeOperationType.eAT_Taper)
                {
                    OpName = "Pilot Drill";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_SemiFinish) == FeatureCAM.tagFMAttributeOperationType.eAT_SemiFinish)
                {
                    OpName = "Tap";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Bore) == FeatureCAM.tagFMAttributeOperationType.eAT_Bore)
                {
                    OpName = "Bore";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_ZLevel) == FeatureCAM.tagFMAttributeOperationType.eAT_ZLevel)
                {
                    OpName = "Counter Bore";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Parallel) == FeatureCAM.tagFMAttributeOperationType.eAT_Parallel)
                {
                    OpName = "Counter Sink";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Isoline) == FeatureCAM.tagFMAttributeOperationType.eAT_Isoline)
                {
                    OpName = "Twist Drill 2";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_StockCurve) == FeatureCAM.tagFMAttributeOperationType.eAT_StockCurve)
                {
                    OpName = "Ream";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Projection) == FeatureCAM.tagFMAttributeOperationType.eAT_Projection)
                {
                    OpName = "Hole Chamfer";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Spiral) == FeatureCAM.tagFMAttributeOperationType.eAT_Spiral)
                {
                    OpName = "Predrill";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Remachine) == FeatureCAM.tagFMAttributeOperationType.eAT_Remachine)
                {
                    OpName = "Back Bore";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Radial) == FeatureCAM.tagFMAttributeOperationType.eAT_Radial)
                {
                    OpName = "Radial";
                }
            }
            else if ((FeatureType & FeatureCAM.tagFMAttributeFeatureType.eAT_Wedm) == FeatureCAM.tagFMAttributeFeatureType.eAT_Wedm)
            {
                // The wire EDM branch reuses the same flag order, from Rough to Remachine, but
                // maps it to wire labels. It does not test Radial, so a wire operation with only
                // that flag keeps the default name.
                if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Rough) == FeatureCAM.tagFMAttributeOperationType.eAT_Rough)
                {
                    OpName = "Wire EDM Retract";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Finish) == FeatureCAM.tagFMAttributeOperationType.eAT_Finish)
                {
                    OpName = "Wire EDM Stop";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Taper) == FeatureCAM.tagFMAttributeOperationType.eAT_Taper)
                {
                    OpName = "Wire EDM Pocket";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_SemiFinish) == FeatureCAM.tagFMAttributeOperationType.eAT_SemiFinish)
                {
                    OpName = "Wire EDM Zigzag";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Bore) == FeatureCAM.tagFMAttributeOperationType.eAT_Bore)
                {
                    OpName = "Wire EDM Cutoff";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_ZLevel) == FeatureCAM.tagFMAttributeOperationType.eAT_ZLevel)
                {
                    OpName = "Wire EDM Contour";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Parallel) == FeatureCAM.tagFMAttributeOperationType.eAT_Parallel)
                {
                    OpName = "Wire EDM 4 Contour";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Isoline) == FeatureCAM.tagFMAttributeOperationType.eAT_Isoline)
                {
                    OpName = "Wire EDM 4 Retract";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_StockCurve) == FeatureCAM.tagFMAttributeOperationType.eAT_StockCurve)
                {
                    OpName = "Wire EDM 4 Stop";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Projection) == FeatureCAM.tagFMAttributeOperationType.eAT_Projection)
                {
                    OpName = "Wire EDM 4 Cutoff";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Spiral) == FeatureCAM.tagFMAttributeOperationType.eAT_Spiral)
                {
                    OpName = "Wire EDM Rapid";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Remachine) == FeatureCAM.tagFMAttributeOperationType.eAT_Remachine)
                {
                    OpName = "Wire EDM 4 Rapid";
                }
            }
            else
            {
                // The general branch builds the name in two independent passes. The first pass
                // picks a prefix from Rough, Finish or SemiFinish, in that order. Taper is not
                // tested here, so that flag adds nothing to a general operation's name.
                if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Rough) == FeatureCAM.tagFMAttributeOperationType.eAT_Rough)
                {
                    OpName = "Rough";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Finish) == FeatureCAM.tagFMAttributeOperationType.eAT_Finish)
                {
                    OpName = "Finish";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_SemiFinish) == FeatureCAM.tagFMAttributeOperationType.eAT_SemiFinish)
                {
                    OpName = "Semi Finish";
                }

                // The second pass picks at most one strategy word, using the first match from Bore
                // down to 3D Spiral. It starts empty so that the length check below can tell
                // whether any flag matched.
                string tempName = "";
                // Worked example: OperationType set to Finish plus Parallel makes the first pass
                // give "Finish" and this pass give "Parallel", so the returned name is "Finish
                // Parallel". Rough plus Spiral plus Remachine gives "Rough Spiral", because Spiral
                // is tested before Remachine.
                if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Bore) == FeatureCAM.tagFMAttributeOperationType.eAT_Bore)
                {
                    tempName = "Bore";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_ZLevel) == FeatureCAM.tagFMAttributeOperationType.eAT_ZLevel)
                {
                    tempName = "Z Level";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Parallel) == FeatureCAM.tagFMAttributeOperationType.eAT_Parallel)
                {
                    tempName = "Parallel";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Isoline) == FeatureCAM.tagFMAttributeOperationType.eAT_Isoline)
                {
                    tempName = "Isoline";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_StockCurve) == FeatureCAM.tagFMAttributeOperationType.eAT_StockCurve)
                {
                    tempName = "Stock Curve";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Projection) == FeatureCAM.tagFMAttributeOperationType.eAT_Projection)
                {
                    tempName = "Projection";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Spiral) == FeatureCAM.tagFMAttributeOperationType.eAT_Spiral)
                {
                    tempName = "Spiral";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Remachine) == FeatureCAM.tagFMAttributeOperationType.eAT_Remachine)
                {
                    tempName = "Remachine";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_Radial) == FeatureCAM.tagFMAttributeOperationType.eAT_Radial)
                {
                    tempName = "Radial";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_PencilMill) == FeatureCAM.tagFMAttributeOperationType.eAT_PencilMill)
                {
                    tempName = "Pencil Mill";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_CBoreEndmill) == FeatureCAM.tagFMAttributeOperationType.eAT_CBoreEndmill)
                {
                    tempName = "Counter Bore Endmill";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_ComboShellMill) == FeatureCAM.tagFMAttributeOperationType.eAT_ComboShellMill)
                {
                    tempName = "Combo Shell Mill";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_PlungeRough) == FeatureCAM.tagFMAttributeOperationType.eAT_PlungeRough)
                {
                    tempName = "Plunge Rough";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_CornerRemachine) == FeatureCAM.tagFMAttributeOperationType.eAT_CornerRemachine)
                {
                    tempName = "Corner Remachine";
                }
                else if ((OperationType & FeatureCAM.tagFMAttributeOperationType.eAT_3DSpiral) == FeatureCAM.tagFMAttributeOperationType.eAT_3DSpiral)
                {
                    tempName = "3D Spiral";
                }

                // A space and the suffix are added only when a strategy word was found. A
                // prefix-only name like "Rough" therefore has no trailing space.
                if (tempName.Length > 0)
                {
                    OpName += " " + tempName;
                }
            }
            // There is a single exit point. Every path through the three branches reaches this
            // return with a non-null string, at least the initial "None Found".
            return OpName;
        }
    }
}
