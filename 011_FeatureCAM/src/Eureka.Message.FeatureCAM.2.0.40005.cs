/*
 * Declares local COM interop interfaces and one enum for a CAM application's automation model,
 * covering a document, features, points, solids, stock and add-in flags. The interfaces hold no
 * code: each call goes to the wrapped COM object, is routed by its DispId, and has its arguments
 * converted as the MarshalAs attributes say (BStr for strings, Struct for VARIANT, Interface for
 * object pointers). TypeIdentifier marks every type as embedded, so the runtime treats it as
 * equivalent to the matching type with the same GUID or identifier.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FeatureCAM
{
	/// <summary>
	/// DefaultMember("Name") together with DispId 0 on Name makes the name the object's default
	/// value for late-bound callers.
	/// </summary>
	[ComImport, DefaultMember("Name"), Guid("2977D4C3-99FB-4B34-9231-372C8D334BCA"), TypeIdentifier]
	public interface IFMDocument : IMFGDocument
	{
		string Name
		{
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		string path
		{
			[DispId(4)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		FMToolCribs ToolCribs
		{
			[DispId(12)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// The getter and setter share DispId 14, so both read and write go to the same COM
		/// property.
		/// </summary>
		string PartName
		{
			[DispId(14)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(14)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		FMToolMaps ToolMaps
		{
			[DispId(15)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// ActiveToolCrib is split into two SpecialName methods because its getter returns an
		/// FMToolCrib interface while its setter takes a string. A C# property can't have two
		/// types, but both methods still share DispId 16.
		/// </summary>
		[SpecialName]
		[DispId(16)]
		[return: MarshalAs(UnmanagedType.Interface)]
		FMToolCrib get_ActiveToolCrib();

		[SpecialName]
		[DispId(16)]
		void set_ActiveToolCrib([In][MarshalAs(UnmanagedType.BStr)] string RHS);

		/// <summary>
		/// A call written as SimToolpath() passes true.
		/// </summary>
		[DispId(20)]
		void SimToolpath([In] bool Show = true);

		FMOperations Operations
		{
			[DispId(24)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		bool Metric
		{
			[DispId(30)]
			get;
		}

		FMToolCrib ActiveToolCribObj
		{
			[DispId(34)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		IFMModels Models
		{
			[DispId(1001)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		FMCurves curves
		{
			[DispId(1003)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(44)]
		void InvalidateAll();

		/// <summary>
		/// Optional object parameters travel as VARIANTs, and C# passes Type.Missing for any that
		/// are left out. The out parameters must still be supplied from C# even though they are
		/// marked Optional.
		/// </summary>
		[DispId(54)]
		void SaveNC2([In][Optional][MarshalAs(UnmanagedType.BStr)] string directory, [In][Optional][MarshalAs(UnmanagedType.Struct)] object use_base_file_name, [In][Optional][MarshalAs(UnmanagedType.BStr)] string file_name, [In][Optional][MarshalAs(UnmanagedType.Struct)] object current_setup_only, [In][Optional] tagFMSaveNCFileType file_types, [In][Optional][MarshalAs(UnmanagedType.Struct)] object create_sub_folder, [Out][Optional][MarshalAs(UnmanagedType.BStr)] out string err_msg, [Out][Optional] out int nc_file_cnt, [Out][Optional][MarshalAs(UnmanagedType.Struct)] out object nc_file_names, [Out][Optional] out int doc_file_cnt, [Out][Optional][MarshalAs(UnmanagedType.Struct)] out object doc_file_names, [Out][Optional] out int macro_file_cnt, [Out][Optional][MarshalAs(UnmanagedType.Struct)] out object macro_file_names);

		string NameWithoutExtension
		{
			[DispId(55)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		FMFeatures Features
		{
			[DispId(1002)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		FMSolids Solids
		{
			[DispId(1005)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		FMSetups Setups
		{
			[DispId(1007)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(1011)]
		[return: MarshalAs(UnmanagedType.Interface)]
		FMPoint AddPoint([In] double X, [In] double Y, [In] double Z);

		FMSetup ActiveSetup
		{
			[DispId(1014)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		FMStock Stock
		{
			[DispId(1018)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Tool crosses as an interface pointer. Options is 0 when omitted.
		/// </summary>
		[DispId(1079)]
		void DrawToolToBMPFile([In, MarshalAs(UnmanagedType.BStr)] string bmp_name, [In] int bmp_width, [In] int bmp_height, [In, MarshalAs(UnmanagedType.Interface)] IFMTool Tool, [In] int options = 0);

		[DispId(1060)]
		void SilentImport([In][MarshalAs(UnmanagedType.BStr)] string filename, [In][Optional][MarshalAs(UnmanagedType.Struct)] object FMImportType);
	}
	[ComImport, Guid("BF2C6371-4783-4B6E-95BE-BB01FDABB5F9"), TypeIdentifier]
	public interface IFMFeature : IFMModel
	{
		/// <summary>
		/// The new modifier hides any Name inherited from IFMModel, so C# binds to this one, which
		/// adds a setter at DispId 0.
		/// </summary>
		new string Name
		{
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(0)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// The six out values receive the box extents. Coordinate_system falls back to eCS_World
		/// through DefaultParameterValue, and specified_ucs_or_setup is passed as a VARIANT.
		/// </summary>
		[DispId(9)]
		void BoundingBox([Out][Optional] out double minX, [Out][Optional] out double minY, [Out][Optional] out double minZ, [Out][Optional] out double maxX, [Out][Optional] out double maxY, [Out][Optional] out double maxZ, [In][Optional][DefaultParameterValue(tagFMCoordinateSpace.eCS_World)] tagFMCoordinateSpace coordinate_system, [In][Optional][MarshalAs(UnmanagedType.Struct)] object specified_ucs_or_setup);

		FMOperations Operations
		{
			[DispId(1002)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// IndexerName exposes this indexer as "Attribute". Its result is dynamic, so members read
		/// from it are bound at run time, and an omitted sub_id goes as Type.Missing.
		/// </summary>
		[IndexerName("Attribute")]
		dynamic this[[In] tagFMAttributeId attr_id, [In][Optional][MarshalAs(UnmanagedType.Struct)] object sub_id]
		{
			[DispId(1006)]
			[return: MarshalAs(UnmanagedType.Struct)]
			get;
		}

		/// <summary>
		/// The type comes back through the out parameter rather than as a return value.
		/// </summary>
		[DispId(1008)]
		void GetFeatureType(out tagFMFeatureType pFeatureType);

		/// <summary>
		/// This is an indexed getter keyed by a string, called from C# as a method because it is
		/// marked SpecialName.
		/// </summary>
		[SpecialName, DispId(1014)]
		dynamic get_UserAttribute([In, MarshalAs(UnmanagedType.BStr)] string attr_id);
	}
	[ComImport, Guid("D9CC2C77-4C39-4194-9237-F67C8C4AC848"), DefaultMember("Name"), TypeIdentifier]
	public interface IFMPoint : IFMModel
	{
		/// <summary>
		/// Exclusive is an optional VARIANT, so it is omitted unless given.
		/// </summary>
		[DispId(3)]
		void Select([In] bool Selected, [In][Optional][MarshalAs(UnmanagedType.Struct)] object exclusive);

		/// <summary>
		/// Invalidate_toolpaths defaults to true when it is left out.
		/// </summary>
		[DispId(6)]
		void Delete([In] bool invalidate_toolpaths = true);
	}
	[ComImport, DefaultMember("Name"), Guid("0516ACBF-5E7D-4E3D-A386-DEB4BFE2EAD2"), TypeIdentifier]
	public interface IFMSolid : IFMModel
	{
		new string Name
		{
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(0)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// Any failure text is returned through err_msg.
		/// </summary>
		[DispId(1003)]
		void ExportToSTL([In][MarshalAs(UnmanagedType.BStr)] string stl_file_name, [Out][Optional][MarshalAs(UnmanagedType.BStr)] out string err_msg);
	}

	[ComImport, TypeIdentifier, DefaultMember("Name"), Guid("CBD3F16E-9072-4F66-99C6-66019BB25513")]
	public interface IFMStock : IFMModel
	{
		/// <summary>
		/// This has the same signature and DispId 9 as IFMFeature.BoundingBox.
		/// </summary>
		[DispId(9)]
		void BoundingBox([Out][Optional] out double minX, [Out][Optional] out double minY, [Out][Optional] out double minZ, [Out][Optional] out double maxX, [Out][Optional] out double maxY, [Out][Optional] out double maxZ, [In][Optional][DefaultParameterValue(tagFMCoordinateSpace.eCS_World)] tagFMCoordinateSpace coordinate_system, [In][Optional][MarshalAs(UnmanagedType.Struct)] object specified_ucs_or_setup);

		tagFMStockType Type
		{
			[DispId(1001)]
			get;
		}

		[DispId(1002)]
		void GetLocation([Out][Optional] out double X, [Out][Optional] out double Y, [Out][Optional] out double Z);

		tagFMIndexType IndexType
		{
			[DispId(1006)]
			get;
			[DispId(1006)]
			[param: In]
			set;
		}

		bool ToolDominant
		{
			[DispId(1007)]
			get;
			[DispId(1007)]
			[param: In]
			set;
		}

		bool SingleProgram
		{
			[DispId(1008)]
			get;
			[DispId(1008)]
			[param: In]
			set;
		}

		string TouchOffSetup
		{
			[DispId(1015)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(1015)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		bool SingleProgramWithProgramStop
		{
			[DispId(1021)]
			get;
			[DispId(1021)]
			[param: In]
			set;
		}

		[DispId(1022)]
		void ExportToSTL([In][MarshalAs(UnmanagedType.BStr)] string stl_file_name, [Out][Optional][MarshalAs(UnmanagedType.BStr)] out string err_msg);

		/// <summary>
		/// Unlike every other member of IFMStock, this has no DispId. All nine results come back
		/// through out parameters, none of them Optional, so a caller must pass each one.
		/// </summary>
		void GetDimensions(out tagFMStockType type, out double x_or_diameter, out double y, out double z_length, out double z_start, out double taper, out tagFMAxisType axis, out int key, out string key_code);
	}
	/// <summary>
	/// The two-string TypeIdentifier matches the enum by scope and full name instead of by a Guid
	/// attribute.
	/// </summary>
	[TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMAddInFlags")]
	public enum tagFMAddInFlags
	{
		/// <summary>
		/// Members count up from 1, so ConnectUserLoad is 2, DisConnectProgramExit is 3 and
		/// DisConnectUserUnLoad is 4. Zero is not a named value.
		/// </summary>
		eAIF_ConnectProgramStart = 1,
		eAIF_ConnectUserLoad,
		eAIF_DisConnectProgramExit,
		eAIF_DisConnectUserUnLoad
	}
}
