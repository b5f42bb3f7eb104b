/*
 * Exposes a machining feature from the host as a COM interface covering its name, bounding box,
 * operations, attribute lookup, feature type and user attributes. Results come back through out
 * parameters, interface pointers, or VARIANTs marshalled as object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FeatureCAM
{
	[ComImport, Guid("BF2C6371-4783-4B6E-95BE-BB01FDABB5F9"), TypeIdentifier]
	public interface IFMFeature : IFMModel
	{
		[DispId(0)]
		string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
		/// <summary>
		/// All six extents are out parameters; an omitted coordinate_system defaults to eCS_World,
		/// and specified_ucs_or_setup travels as a VARIANT.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(9)] void BoundingBox([Optional] out double minX, [Optional] out double minY, [Optional] out double minZ, [Optional] out double maxX, [Optional] out double maxY, [Optional] out double maxZ, [In, Optional, DefaultParameterValue(tagFMCoordinateSpace.eCS_World)] tagFMCoordinateSpace coordinate_system, [In, Optional, MarshalAs(UnmanagedType.Struct)] object specified_ucs_or_setup);
		[DispId(1002)] FMOperations Operations { [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		/// <summary>
		/// IndexerName makes COM see this as the parameterized property Attribute, while C# reads
		/// it as feature[attrId, subId].
		/// </summary>
		[DispId(1006)] [IndexerName("Attribute")] object this[[In] tagFMAttributeId attr_id, [In, MarshalAs(UnmanagedType.Struct)][Optional] object sub_id] { [MethodImpl(MethodImplOptions.InternalCall), DispId(1006)] [return: MarshalAs(UnmanagedType.Struct)] get; }
		[MethodImpl(MethodImplOptions.InternalCall), DispId(1008)] void GetFeatureType(out tagFMFeatureType pFeatureType);
		/// <summary>
		/// SpecialName marks this as the getter of a named indexed property that C# cannot declare,
		/// so callers invoke get_UserAttribute directly.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Struct)]
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1014)]
		object get_UserAttribute([In, MarshalAs(UnmanagedType.BStr)] string attr_id);
	}
}
