// Stand-in of the running CAM host, continued for part 012's setup sheets: the host's types that
// 012 names and no file declares (part documentation, window, tool maps, thread tool), and the
// document's setups with their features and operations, the tools the operations use, the tool
// maps, the stock, the part documentation and the window. Pictures the host would draw (the
// window's view, a tool) are written as blank placeholders of the asked size.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;

namespace FeatureCAM
{
    public interface FMPartDocumentation { string Title { get; } string Comments { get; } }
    public interface FMWindow
    {
        void SetViewVector(double view_x, double view_y, double view_z, double up_x, double up_y, double up_z);
        /// <summary>Writes a PNG picture of the window's view.</summary>
        void SaveImage(string file_name, int width, int height);
    }
    public interface IFMThreadTool : IFMTool { tagFMTurnHolderOrientation HolderOrientation { get; } }
    public interface IFMToolMaps : IEnumerable
    {
        int Count { get; }
        IFMToolMap2 Item(object index);
    }
    public interface IFMToolMap2
    {
        IFMTool Tool { get; }
        tagFMTurretType turret { get; }
        int ToolNumber { get; }
        int DiameterOffsetRegister { get; }
        int LengthOffsetRegister { get; }
        int Length2ndOffsetRegister { get; }
        IFMOperToolMaps Operations { get; }
    }

    public partial class StandInDocument
    {
        public readonly StandInSetups AllSetups = new StandInSetups();
        public readonly StandInToolMaps Maps = new StandInToolMaps();
        public readonly StandInPartDocumentation Part = new StandInPartDocumentation();
        public readonly StandInWindow Window = new StandInWindow();
        internal StandInSetup active;

        public FMSetup ActiveSetup => active;
        public FMToolMaps ToolMaps => Maps;
        public FMPartDocumentation PartDocumentation => Part;
        public FMWindow ActiveWindow => Window;
        /// <summary>
        /// Tool and options are ignored, so every tool gives the same blank white bitmap, whereas
        /// the host draws the tool that is passed.
        /// </summary>
        public void DrawToolToBMPFile(string bmp_name, int bmp_width, int bmp_height, IFMTool Tool, int options = 0) => StandInWindow.Blank(bmp_name, bmp_width, bmp_height, ImageFormat.Bmp);

        public StandInSetup AddSetup(string name, tagFMSetupType type)
        {
            var setup = new StandInSetup { Document = this, Name = name, Type = type };
            AllSetups.Add(setup);
            if (active == null) active = setup;
            return setup;
        }

        public StandInToolMap AddToolMap(IFMTool tool, int number, tagFMTurretType turret = tagFMTurretType.eTT_TURRET1)
        {
            var map = new StandInToolMap { Tool = tool, ToolNumber = number, turret = turret };
            Maps.Add(map);
            return map;
        }

        /// <summary>A sample part (in place of the default setup): a milling setup and a turning setup on two turrets, with their tools.</summary>
        public void AddSampleSetups()
        {
            AllSetups.Clear();
            StockBox.Type = tagFMStockType.eST_Block;
            Part.Title = "Bracket";
            Part.Comments = "Sample part";
            var em12 = new StandInEndMill { Name = "EM 12", Diameter = 12, ShankDiameter = 12, CutterLength = 30, OverallLength = 80, Flutes = 4 };
            var em6 = new StandInEndMill { Name = "EM 6", Diameter = 6, ShankDiameter = 6, CutterLength = 16, OverallLength = 60, EndRadius = 0.5, Flutes = 3 };
            var rough = new StandInLatheTool { Name = "OD Rough", HolderLength = 100, InsertTipRadius = 0.8, HolderOrientation = tagFMTurnHolderOrientation.eTHO_WN, CoolantOverride = tagFMCoolantType.eCT_Flood };
            var finish = new StandInLatheTool { Name = "OD Finish", HolderLength = 100, InsertTipRadius = 0.4, HolderOrientation = tagFMTurnHolderOrientation.eTHO_WS, CoolantOverride = tagFMCoolantType.eCT_Flood };

            var mill = AddSetup("Mill", tagFMSetupType.eST_Milling);
            mill.FixtureID = "Vise 1";
            var pocket = mill.AddFeature("pocket1", tagFMFeatureType.eFT_Pocket, -10, 0);
            pocket.Attributes.Set(tagFMAttributeId.eAID_RoughCutterComp, null, 0.0, false);
            pocket.Attributes.Set(tagFMAttributeId.eAID_CutterComp, null, 1.0, false);
            pocket.AddOperation("pocket1_rough", em12, tagFMAttributeOperationType.eAT_Rough, 10, 120, 300)
                .Attributes.Set(tagFMAttributeId.eAID_RoughZIncrement, null, 2.5, false);
            pocket.AddOperation("pocket1_finish", em6, tagFMAttributeOperationType.eAT_Finish, 10, 90, 180)
                .Attributes.Set(tagFMAttributeId.eAID_SurfaceFinishLeaveAllowance, null, 0.25, false);
            pocket.UserAttributes["NCmt"] = "Check depth";

            var lathe = AddSetup("Lathe", tagFMSetupType.eST_Turning);
            lathe.FixtureID = "Chuck";
            var turn = lathe.AddFeature("turn1", tagFMFeatureType.eFT_Turn_Bore, -40, 0);
            turn.Attributes.Set(tagFMAttributeId.eAID_TurnTNRRough, null, 1.0, false);
            turn.Attributes.Set(tagFMAttributeId.eAID_TurnWSP, null, 0.0, false);
            turn.AddOperation("turn1_rough", rough, tagFMAttributeOperationType.eAT_Rough, 2, 250, 240);
            turn.AddOperation("turn1_finish", finish, tagFMAttributeOperationType.eAT_Finish, 0.5, 300, 120);

            AddToolMap(em12, 1);
            AddToolMap(em6, 2).OperMaps.Add(new StandInOperToolMap { UniqueOperationName = "pocket1_finish", LengthOffsetRegister = 22 });
            AddToolMap(rough, 3, tagFMTurretType.eTT_TURRET1);
            AddToolMap(finish, 4, tagFMTurretType.eTT_TURRET2);
        }
    }

    public partial class StandInOperation
    {
        public IFMTool Tool { get; set; }
        public double Feed { get; set; }
        public double Speed { get; set; }
        public double Depth { get; set; }
        public double MachSeconds { get; set; }
        public tagFMAttributeOperationType OperationKind;
        /// <summary>The stand-in's documents are in inches.</summary>
        public string DepthText => Depth + " in.";
        public string MachTimeString => TimeSpan.FromSeconds(MachSeconds).ToString(@"h\:mm\:ss");
        public void GetOperationType(out tagFMAttributeFeatureType pFeatureType, out tagFMAttributeOperationType pOperationType)
        {
            // The feature type always comes back as the enum's default value, whereas the host
            // reports the kind of feature the operation belongs to. Only the operation kind is
            // real here.
            pFeatureType = default;
            pOperationType = OperationKind;
        }
    }

    public class StandInToolMaps : StandInCollection<IFMToolMap2>, FMToolMaps { }
    public class StandInOperToolMaps : StandInCollection<FMOperToolMap>, IFMOperToolMaps { }

    public partial class StandInSetup
    {
        public StandInDocument Document;
        public readonly StandInFeatures AllFeatures = new StandInFeatures();
        public tagFMSetupType Type { get; set; }
        public string FixtureID { get; set; } = "";
        public string PartName { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public FMFeatures Features => AllFeatures;
        public void Activate()
        {
            Activations++;
            if (Document != null) Document.active = this;
        }

        /// <summary>The sum of its operations' machining times.</summary>
        public void TotalMachineTime(out int hours, out int minutes, out int seconds, out int tenth_second)
        {
            var total = TimeSpan.FromSeconds(AllFeatures.Cast<StandInFeature>().SelectMany(f => f.AllOperations).Cast<StandInOperation>().Sum(o => o.MachSeconds));
            hours = (int)total.TotalHours;
            minutes = total.Minutes;
            seconds = total.Seconds;
            tenth_second = total.Milliseconds / 100;
        }

        public StandInFeature AddFeature(string name, tagFMFeatureType type, double minZ, double maxZ)
        {
            var feature = new StandInFeature(Document, name, type) { MinZ = minZ, MaxZ = maxZ };
            AllFeatures.Add(feature);
            return feature;
        }
    }

    /// <summary>A feature: its operations, its own attributes (falling back to the document's) and user attributes.</summary>
    public partial class StandInFeature
    {
        private readonly StandInDocument doc;
        private readonly tagFMFeatureType type;
        public readonly StandInOperations AllOperations = new StandInOperations();
        public readonly StandInAttributes Attributes = new StandInAttributes();
        public readonly Dictionary<string, object> UserAttributes = new Dictionary<string, object>();
        public double MinZ, MaxZ;
        public StandInFeature(StandInDocument document, string name, tagFMFeatureType featureType) : this(name) { doc = document; type = featureType; }

        public FMOperations Operations => AllOperations;
        public dynamic this[tagFMAttributeId attr_id, object sub_id = null] => Attributes.Get(attr_id, sub_id) ?? doc.Attributes.Get(attr_id, sub_id);
        public dynamic get_UserAttribute(string attr_id) => UserAttributes.TryGetValue(attr_id, out var value) ? value : null;
        public void GetFeatureType(out tagFMFeatureType pFeatureType) => pFeatureType = type;
        public void BoundingBox(out double minX, out double minY, out double minZ, out double maxX, out double maxY, out double maxZ, tagFMCoordinateSpace coordinate_system = tagFMCoordinateSpace.eCS_World, object specified_ucs_or_setup = null)
        {
            // X and Y are always zero and coordinate_system is ignored, since only the Z range
            // given to AddFeature is stored. The host gives the feature's full box in the
            // requested space.
            minX = minY = maxX = maxY = 0;
            minZ = MinZ;
            maxZ = MaxZ;
        }

        public StandInOperation AddOperation(string name, IFMTool tool, tagFMAttributeOperationType kind, double depth, double feed, double seconds)
        {
            // Speed is not set on its own but derived as ten times the feed, so a feed of 120
            // gives a speed of 1200, whereas the host keeps speed and feed as separate settings.
            var op = new StandInOperation(doc, name) { Tool = tool, OperationKind = kind, Depth = depth, Feed = feed, Speed = 10 * feed, MachSeconds = seconds };
            AllOperations.Add(op);
            return op;
        }
    }

    /// <summary>What every tool kind has.</summary>
    public class StandInTool : IFMTool
    {
        public string Name { get; set; }
        public tagFMCoolantType CoolantOverride { get; set; } = tagFMCoolantType.eCT_NoOverride;
        public bool Metric { get; set; }
        public string Holder { get; set; } = "";
        public double ExposedLength { get; set; }
        public int DefToolSlot { get; set; }
        public void SaveHolderGeomAsSTL(string file_name, bool metric) => throw new NotImplementedException();
    }

    public class StandInEndMill : StandInTool, IFMEndMill
    {
        public double Diameter { get; set; }
        public double ShankDiameter { get; set; }
        public double CutterLength { get; set; }
        public double OverallLength { get; set; }
        public double EndRadius { get; set; }
        public double Taper { get; set; }
        public int Flutes { get; set; }
        public double DepthOfCut { get; set; }
        public double Stepover { get; set; }
        public double RampAngle { get; set; }
    }

    public class StandInLatheTool : StandInTool, IFMLatheTool
    {
        public double HolderLength { get; set; }
        public double InsertTipRadius { get; set; }
        public tagFMTurnHolderOrientation HolderOrientation { get; set; }
    }

    public class StandInToolMap : IFMToolMap2
    {
        public readonly StandInOperToolMaps OperMaps = new StandInOperToolMaps();
        public IFMTool Tool { get; set; }
        public tagFMTurretType turret { get; set; }
        public int ToolNumber { get; set; }
        public int DiameterOffsetRegister { get; set; } = -1;
        public int LengthOffsetRegister { get; set; } = -1;
        public int Length2ndOffsetRegister { get; set; } = -1;
        public IFMOperToolMaps Operations => OperMaps;
    }

    /// <summary>One operation's own registers; -1 leaves the tool map's.</summary>
    public class StandInOperToolMap : FMOperToolMap
    {
        public string FeatureName { get; set; } = "";
        public string UniqueOperationName { get; set; }
        public int DiameterOffsetRegister { get; set; } = -1;
        public int LengthOffsetRegister { get; set; } = -1;
        public int Length2ndOffsetRegister { get; set; } = -1;
    }

    /// <summary>The stock's kind and dimensions, as the stock dialog gives them.</summary>
    public partial class StandInStock
    {
        public tagFMStockType Type { get; set; }
        public double X = 100, Y = 60, ZLength = 25, ZStart;
        public void GetDimensions(out tagFMStockType type, out double x_or_diameter, out double y, out double z_length, out double z_start, out double taper, out tagFMAxisType axis, out int key, out string key_code)
        {
            type = Type;
            x_or_diameter = X;
            y = Y;
            z_length = ZLength;
            z_start = ZStart;
            // Taper, axis, key and key_code are fixed here (no taper, the Z axis, 0 and an empty
            // code) whatever the stock is, whereas the host reports the stock dialog's values.
            taper = 0;
            axis = tagFMAxisType.eAT_AxisZ;
            key = 0;
            key_code = "";
        }
    }

    public class StandInPartDocumentation : FMPartDocumentation
    {
        public string Title { get; set; } = "";
        public string Comments { get; set; } = "";
    }

    /// <summary>The document's window: its view vector, and the pictures written of it.</summary>
    public class StandInWindow : FMWindow
    {
        public double[] ViewVector = new double[6];
        /// <summary>
        /// Only stores the six values and does not turn any view, so SaveImage still writes the
        /// same blank picture, whereas the host reorients the window's view.
        /// </summary>
        public void SetViewVector(double view_x, double view_y, double view_z, double up_x, double up_y, double up_z) => ViewVector = new[] { view_x, view_y, view_z, up_x, up_y, up_z };
        public void SaveImage(string file_name, int width, int height) => Blank(file_name, width, height, ImageFormat.Png);

        internal static void Blank(string file_name, int width, int height, ImageFormat format)
        {
            using (var bitmap = new Bitmap(width, height))
            {
                using (var g = Graphics.FromImage(bitmap)) g.Clear(Color.White);
                bitmap.Save(file_name, format);
            }
        }
    }
}
