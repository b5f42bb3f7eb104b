/*
 * Enumerations whose integer values are exchanged with the FeatureCAM automation interface as
 * constants and settings. Each TypeIdentifier attribute pairs an enum with the type of the given
 * name under the shared scope GUID, so the runtime can treat it as equivalent to that type and
 * values pass through interface calls unchanged. Some enums are bit flags that can be combined,
 * some are consecutive codes, and one reuses the same numbers for several operation families, so a
 * value's meaning depends on context.
 */
namespace FeatureCAM {
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The values from 1 to 64 are distinct powers of two and can be ORed together; for example
    /// OperationsList | NCCode gives 1 | 8 = 9. UseDefault (0) sets no bit.
    /// </summary>
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMSaveNCFileType")]
    public enum tagFMSaveNCFileType {
        eNCFT_UseDefault = 0,
        
        eNCFT_OperationsList = 1,
        
        eNCFT_ToolListAllSetups = 2,
        
        eNCFT_ToolListEachSetup = 4,
        
        eNCFT_NCCode = 8,
        
        eNCFT_ToolData = 16,
        
        eNCFT_FeedSpeedData = 32,
        
        eNCFT_MachiningConfiguration = 64,
        
        /// <summary>
        /// -1 has every bit set in two's complement, so it contains all seven single flags above.
        /// </summary>
        eNCFG_AllFiles = -1,
    }
    
    /// <summary>
    /// The milling values are distinct bits, but the hole family (from TwistDrill) and the wire
    /// family (from WedmRetract) start again at 1. So Rough, TwistDrill and WedmRetract are all 1,
    /// and an equality or bit test only means something once the operation family is known.
    /// </summary>
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMAttributeOperationType")]
    public enum tagFMAttributeOperationType {
        eAT_Rough = 1,
        
        eAT_Finish = 2,
        
        eAT_Taper = 4,
        
        eAT_SemiFinish = 8,
        
        eAT_Bore = 16,
        
        eAT_ZLevel = 32,
        
        eAT_Parallel = 64,
        
        eAT_Isoline = 128,
        
        eAT_StockCurve = 256,
        
        eAT_Projection = 512,
        
        eAT_Spiral = 1024,
        
        eAT_Remachine = 2048,
        
        eAT_Radial = 4096,
        
        eAT_PencilMill = 8192,
        
        eAT_CBoreEndmill = 16384,
        
        eAT_ComboShellMill = 32768,
        
        eAT_PlungeRough = 65536,
        
        eAT_CornerRemachine = 131072,
        
        eAT_3DSpiral = 262144,
        
        /// <summary>
        /// The bits jump from 262144 (2^18) to 33554432 (2^25), so bits 19 to 24 carry no name in
        /// the milling set.
        /// </summary>
        eAT_SteepShallow = 33554432,
        
        eAT_NT2DRough = 67108864,
        
        eAT_NT2DFinish = 134217728,
        
        eAT_NT2DSemiFinish = 268435456,
        
        /// <summary>
        /// Named by part 012's callers and given by no declaration; its value is chosen here, a bit
        /// that no other value and no skipped range uses.
        /// </summary>
        eAT_MillChamfer = 536870912,
        
        eAT_TwistDrill = 1,
        
        eAT_SpotDrill = 2,
        
        eAT_PilotDrill = 4,
        
        eAT_Tap = 8,
        
        /// <summary>
        /// This is 32 and not 16, so bit 16 is unused in the hole family between Tap (8) and CBore.
        /// </summary>
        eAT_CBore = 32,
        
        eAT_CSink = 64,
        
        eAT_TwistDrill2 = 128,
        
        eAT_Ream = 256,
        
        eAT_HoleChamfer = 512,
        
        eAT_Predrill = 1024,
        
        eAT_BBore = 2048,
        
        eAT_WedmRetract = 1,
        
        eAT_WedmStop = 2,
        
        eAT_WedmPocket = 4,
        
        eAT_WedmZigzag = 8,
        
        eAT_WedmCutoff = 16,
        
        eAT_WedmContour = 32,
        
        eAT_Wedm4Contour = 64,
        
        eAT_Wedm4Retract = 128,
        
        eAT_Wedm4Stop = 256,
        
        eAT_Wedm4Cutoff = 512,
        
        eAT_WedmRapid = 1024,
        
        eAT_Wedm4Rapid = 2048,
        
        /// <summary>
        /// NoOper sets no bit. AnyOper (2^30) is above every other value here, including
        /// MillChamfer (2^29).
        /// </summary>
        eAT_NoOper = 0,
        
        eAT_AnyOper = 1073741824,
    }

    /// <summary>
    /// These are consecutive codes, not flags. Error is 0, so an axis field that was never assigned
    /// reads as Error.
    /// </summary>
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMAxisType")]
    public enum tagFMAxisType {
        eAT_Error = 0,
        
        eAT_AxisX = 1,
        
        eAT_AxisY = 2,
        
        eAT_AxisZ = 3,
    }
    /// <summary>
    /// NoOverride (-1) lies below CoolantOff, and the remaining codes run consecutively from 0 to
    /// 10.
    /// </summary>
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMCoolantType")]
    public enum tagFMCoolantType {
        eCT_NoOverride = -1,
        
        eCT_CoolantOff = 0,
        
        eCT_Flood = 1,
        
        eCT_Mist = 2,
        
        eCT_Coolant3 = 3,
        
        eCT_Coolant4 = 4,
        
        eCT_Coolant5 = 5,
        
        eCT_Coolant6 = 6,
        
        eCT_Coolant7 = 7,
        
        eCT_Coolant8 = 8,
        
        eCT_Coolant9 = 9,
        
        eCT_Coolant10 = 10,
    }
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMCoordinateSpace")]
    public enum tagFMCoordinateSpace {
        eCS_World = 0,
        
        eCS_CurrentSetup = 1,
        
        eCS_CurrentUCS = 2,
        
        eCS_FeaturesSetup = 3,
        
        eCS_SpecifiedUCS = 4,
        
        eCS_SpecifiedSetup = 5,
    }
    
    /// <summary>
    /// The codes run consecutively from 0 to 33. Because default(tagFMFeatureType) is 0, an
    /// unassigned field reads as Turn_Bore (and Turn), not as UnknownFeatureType (32).
    /// </summary>
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMFeatureType")]
    public enum tagFMFeatureType {
        eFT_Turn_Bore = 0,
        
        /// <summary>
        /// Named by part 012's callers; taken here as the turn/bore feature.
        /// </summary>
        eFT_Turn = eFT_Turn_Bore,
        
        eFT_FaceTurn = 1,
        
        eFT_GrooveTurn = 2,
        
        eFT_Cutoff = 3,
        
        eFT_BarFeed = 4,
        
        eFT_Subspindle = 5,
        
        eFT_Thread = 6,
        
        eFT_Hole = 7,
        
        eFT_RectPocket = 8,
        
        eFT_StepBore = 9,
        
        eFT_Pocket = 10,
        
        eFT_Side = 11,
        
        eFT_Slot = 12,
        
        eFT_Face = 13,
        
        eFT_Groove = 14,
        
        eFT_Boss = 15,
        
        eFT_Chamfer = 16,
        
        eFT_Round = 17,
        
        eFT_ThreadMill = 18,
        
        eFT_SurfaceMill = 19,
        
        eFT_Wire = 20,
        
        eFT_PtListPattern = 21,
        
        eFT_RectPattern = 22,
        
        eFT_RadialPattern = 23,
        
        eFT_LinearPattern = 24,
        
        eFT_HoleTurn = 25,
        
        eFT_Group = 26,
        
        eFT_ProgramStop = 27,
        
        eFT_UserFeatureMill = 28,
        
        eFT_UserFeatureTurn = 29,
        
        eFT_UserFeatureWire = 30,
        
        eFT_TurnTransfer = 31,
        
        eFT_UnknownFeatureType = 32,
        
        eFT_Eject = 33,
    }
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMHoleCycles")]
    public enum tagFMHoleCycles {
        eHC_Drill = 0,
        
        eHC_SpotFace = 1,
        
        eHC_DeepHole = 2,
        
        eHC_Tap = 3,
        
        eHC_ChipBreak = 4,
        
        eHC_ReamFDF = 5,
        
        eHC_ReamFF = 6,
        
        eHC_ReamFSR = 7,
        
        eHC_BoreNoDrag = 8,
        
        eHC_BackBore = 9,
        
        eHC_BoreFDSJ = 10,
        
        eHC_RevTap = 11,
    }

    /// <summary>
    /// Milling, Turning and Wire are separate bits. Unknown is int.MinValue, which sets only the
    /// sign bit and shares no bit with the other three. A default value of 0 matches none of the
    /// names.
    /// </summary>
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMSetupType")]
    public enum tagFMSetupType {
        eST_Milling = 1,
        
        eST_Turning = 2,
        
        eST_Wire = 4,
        
        eST_Unknown = -2147483648,
    }

    /// <summary>
    /// Error is 0, so a stock type that was never set reads as Error.
    /// </summary>
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMStockType")]
    public enum tagFMStockType {
        eST_Error = 0,
        
        eST_Block = 1,
        
        eST_Round = 2,
        
        eST_NSided = 3,
        
        eST_UserDefined = 4,
    }

    /// <summary>
    /// The eight directional codes take 0 to 7. 8 has no name, and NEUTRAL follows at 9.
    /// </summary>
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMTurnHolderOrientation")]
    public enum tagFMTurnHolderOrientation {
        eTHO_NW = 0,
        
        eTHO_NE = 1,
        
        eTHO_WN = 2,
        
        eTHO_WS = 3,
        
        eTHO_SW = 4,
        
        eTHO_SE = 5,
        
        eTHO_EN = 6,
        
        eTHO_ES = 7,

        eTHO_NEUTRAL = 9,

        /// <summary>
        /// Named by 013 and given by no declaration: its value is chosen here.
        /// </summary>
        eTHO_NN = 10,
    }
    
    /// <summary>
    /// The codes are zero-based, so TURRET1 is 0 and a turret's number is the value plus 1.
    /// </summary>
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMTurretType")]
    public enum tagFMTurretType {
        eTT_TURRET1 = 0,
        
        eTT_TURRET2 = 1,
        
        eTT_TURRET3 = 2,
        
        eTT_TURRET4 = 3,
    }
}
