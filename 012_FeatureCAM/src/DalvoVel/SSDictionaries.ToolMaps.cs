/*
 * Decides whether a FeatureCAM operation uses cutter compensation, and fills placeholder
 * dictionaries from the active document's tool map. CutterCompState picks one compensation
 * attribute based on the feature type and the operation-type bits, then reports whether that
 * attribute is nonzero. BuildToolMapMappings scans the tool map for entries whose tool name
 * matches the operation's tool and whose holder orientation agrees, as checked by
 * HasSameHolderOrientation. For each such entry it writes the turret name into operationMappings
 * and into matching entries of the class-level tools list, then resolves the offset registers. The
 * document is reached through SSUtil.fc, so a document must be active when it runs.
 */
using FeatureCAM;
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Web.Script.Serialization;
using RestSharp;
using System.Windows.Forms;

namespace DalvoVel
{
    internal partial class SSDictionaries
    {
        // 判断工序是否带刀补
        private bool CutterCompState(IFMOperation operation, FMFeature feature)
        {
            tagFMAttributeFeatureType featureAttrType;
            tagFMAttributeOperationType opAttrType;
            tagFMFeatureType featureType;
            // Feature types not handled below leave this at 0, so they report no compensation.
            double cutterComp = 0.0;
            operation.GetOperationType(out featureAttrType, out opAttrType);
            feature.GetFeatureType(out featureType);
            if (featureType == tagFMFeatureType.eFT_Turn || featureType == tagFMFeatureType.eFT_FaceTurn || featureType == tagFMFeatureType.eFT_UserFeatureTurn)
            {
                // Rough is tested before SemiFinish, so an operation carrying both bits counts as
                // rough; every other turning operation, finish included, reads eAID_TurnWSP.
                if ((opAttrType & tagFMAttributeOperationType.eAT_Rough) != 0)
                    cutterComp = feature[tagFMAttributeId.eAID_TurnTNRRough];
                else if ((opAttrType & tagFMAttributeOperationType.eAT_SemiFinish) != 0)
                    cutterComp = feature[tagFMAttributeId.eAID_TurnTNRSemi];
                else
                    cutterComp = feature[tagFMAttributeId.eAID_TurnWSP];
            }
            else if (featureType == tagFMFeatureType.eFT_SurfaceMill)
            {
                cutterComp = feature[tagFMAttributeId.eAID_SurfaceCutterComp];
            }
            else if (featureType == tagFMFeatureType.eFT_ThreadMill)
            {
                cutterComp = feature[tagFMAttributeId.eAID_ThdMillCutterComp];
            }
            else if (featureType == tagFMFeatureType.eFT_Hole)
            {
                // For holes, finish reads the value from the operation rather than the feature,
                // and rough needs the Taper bit as well; any other hole operation, such as a plain
                // rough without Taper, stays 0 and returns false.
                if ((opAttrType & tagFMAttributeOperationType.eAT_Finish) != 0)
                    cutterComp = operation[tagFMAttributeId.eAID_CutterComp];
                else if ((opAttrType & tagFMAttributeOperationType.eAT_Rough) != 0 && (opAttrType & tagFMAttributeOperationType.eAT_Taper) != 0)
                    cutterComp = feature[tagFMAttributeId.eAID_RoughCutterComp];
            }
            else if (featureAttrType == tagFMAttributeFeatureType.eAT_Slot ||
                    featureType == tagFMFeatureType.eFT_RectPocket || featureType == tagFMFeatureType.eFT_Side || featureType == tagFMFeatureType.eFT_Groove ||
                    featureType == tagFMFeatureType.eFT_Boss || featureType == tagFMFeatureType.eFT_Round || featureType == tagFMFeatureType.eFT_Slot ||
                    featureType == tagFMFeatureType.eFT_StepBore || featureType == tagFMFeatureType.eFT_UserFeatureMill || featureType == tagFMFeatureType.eFT_Pocket)
            {
                // This branch is reached by a slot attribute type whatever the feature type is, or
                // by any of the listed milling feature types; Rough takes precedence over
                // MillChamfer.
                if ((opAttrType & tagFMAttributeOperationType.eAT_Rough) != 0)
                    cutterComp = feature[tagFMAttributeId.eAID_RoughCutterComp];
                else if ((opAttrType & tagFMAttributeOperationType.eAT_MillChamfer) != 0)
                    cutterComp = feature[tagFMAttributeId.eAID_ChamferCutterComp];
                else
                    cutterComp = feature[tagFMAttributeId.eAID_CutterComp];
            }
            else if (featureType == tagFMFeatureType.eFT_Chamfer)
            {
                if ((opAttrType & tagFMAttributeOperationType.eAT_Rough) != 0)
                    cutterComp = feature[tagFMAttributeId.eAID_RoughCutterComp];
                else
                    cutterComp = feature[tagFMAttributeId.eAID_ChamferCutterComp];
            }
            // Any nonzero value, negative as well as positive, counts as compensation being on.
            if (cutterComp == 0) return false;
            return true;
        }

        // 根据机床刀库生成刀具映射
        private void BuildToolMapMappings(Dictionary<string, string> operationMappings, IFMOperation operation)
        {
            IFMToolMaps toolMaps = SSUtil.fc.ActiveDocument.ToolMaps;

            // The tool map collection is indexed from 1, hence Item(iToolMap + 1); every matching
            // entry is processed, so when several match, the last one's values overwrite the
            // earlier ones.
            for (int iToolMap = 0; iToolMap < toolMaps.Count; iToolMap++)
            {
                IFMToolMap2 toolMap = (IFMToolMap2)toolMaps.Item(iToolMap + 1);

                // Matching on the name alone could pick up the same tool mapped with a different
                // holder orientation.
                if (toolMap.Tool.Name.Equals(operation.Tool.Name) && HasSameHolderOrientation(toolMap.Tool, operation.Tool))
                {
                    tagFMTurretType turret = toolMap.turret;
                    // Turrets 1 to 4 become the zero-based strings "0" to "3"; any other turret
                    // value keeps "0".
                    string turretName = "0";
                    switch (turret)
                    {
                        case tagFMTurretType.eTT_TURRET1: turretName = "0"; break;
                        case tagFMTurretType.eTT_TURRET2: turretName = "1"; break;
                        case tagFMTurretType.eTT_TURRET3: turretName = "2"; break;
                        case tagFMTurretType.eTT_TURRET4: turretName = "3"; break;
                        default: break;
                    }
                    SSUtil.SetDictValue(operationMappings, "{operation.turret_name}", turretName);

                    // 更新刀具列表信息
                    foreach (Dictionary<string, string> toolMapping in tools)
                    {
                        // Every entry in tools with this tool name gets the turret and tool
                        // number, not just the first one.
                        if (SSUtil.GetDictValue(toolMapping, "{tool.name}").Equals(toolMap.Tool.Name))
                        {
                            SSUtil.SetDictValue(toolMapping, "{tool.turret_name}", turretName);
                            SSUtil.SetDictValue(toolMapping, "{tool.number}", toolMap.ToolNumber.ToString());
                        }
                    }

                    long diameterOffsetRegister = toolMap.DiameterOffsetRegister;
                    // A register of -1 means none is set, so the tool number is used instead; for
                    // example, tool number 5 with a length register of -1 yields 5.
                    if (diameterOffsetRegister == -1) diameterOffsetRegister = toolMap.ToolNumber;
                    long lengthOffsetRegister = toolMap.LengthOffsetRegister;
                    if (lengthOffsetRegister == -1) lengthOffsetRegister = toolMap.ToolNumber;
                    long length2ndOffsetRegister = toolMap.Length2ndOffsetRegister;
                    if (length2ndOffsetRegister == -1) length2ndOffsetRegister = toolMap.ToolNumber;

                    string opUniqueName = operation.Name;
                    IFMOperToolMaps operMaps = toolMap.Operations;
                    if (operMaps != null)
                    {
                        for (int iOperToolMap = 0; iOperToolMap < operMaps.Count; iOperToolMap++)
                        {
                            IFMOperToolMap operMap = operMaps.Item(iOperToolMap + 1);
                            // A per-operation override is found by matching the unique operation
                            // name; only its fields that are not -1 replace the defaults, and the
                            // search stops at the first match.
                            if (operMap != null && opUniqueName == operMap.UniqueOperationName)
                            {
                                long operMapDiameterOffsetReg = operMap.DiameterOffsetRegister;
                                long operMapLengthOffsetReg = operMap.LengthOffsetRegister;
                                long operMapLength2ndOffsetReg = operMap.Length2ndOffsetRegister;

                                if (operMapDiameterOffsetReg != -1)
                                    diameterOffsetRegister = operMapDiameterOffsetReg;
                                if (operMapLengthOffsetReg != -1)
                                    lengthOffsetRegister = operMapLengthOffsetReg;
                                if (operMapLength2ndOffsetReg != -1)
                                    length2ndOffsetRegister = operMapLength2ndOffsetReg;
                                break;
                            }
                        }
                        // These keys are written only when the Operations collection is not null;
                        // otherwise they keep whatever operationMappings already held.
                        SSUtil.SetDictValue(operationMappings, "{operation.diameter_offset_register}", diameterOffsetRegister.ToString());
                        SSUtil.SetDictValue(operationMappings, "{operation.length_offset_register}", lengthOffsetRegister.ToString());
                        SSUtil.SetDictValue(operationMappings, "{operation.2nd_length_offset_register}", length2ndOffsetRegister.ToString());
                    }
                }
            }
        }

        // 判断刀具与工位方向是否一致
        private bool HasSameHolderOrientation(IFMTool mapTool, IFMTool operationTool)
        {
            // Orientation is compared only when both tools are lathe tools or both are thread
            // tools; any other pair, mixed kinds included, counts as matching.
            if (mapTool is IFMLatheTool && operationTool is IFMLatheTool)
            {
                if (((IFMLatheTool)mapTool).HolderOrientation != ((IFMLatheTool)operationTool).HolderOrientation)
                    return false;
            }
            if (mapTool is IFMThreadTool && operationTool is IFMThreadTool)
            {
                if (((IFMThreadTool)mapTool).HolderOrientation != ((IFMThreadTool)operationTool).HolderOrientation)
                    return false;
            }
            return true;
        }
    }
}
