/*
 * Exposes a machining operation through COM. Its name, tool, feed, speed, depth and time text are
 * read-only. Attributes are read through an indexer keyed by tagFMAttributeId and written with
 * SetAttribute. GetOperationType returns the feature and operation kinds through two out
 * parameters.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace FeatureCAM
{
	[Guid("AA4B8E71-02F0-4656-B5A5-02D9A985F92D")]
	[TypeIdentifier()]
	[ComImport()]
	public interface IFMOperation
	{
		[DispId(0)]
		string Name
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(1)]
		IFMTool Tool
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(3)]
		double Feed
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			get;
		}

		[DispId(4)]
		double Speed
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(4)]
			get;
		}

		/// <summary>
		/// C# callers write op[id] or op[id, sub], while COM sees the member as Attribute. An
		/// omitted sub_id is sent as Type.Missing. The VARIANT result comes back as dynamic, so its
		/// members are bound only at run time.
		/// </summary>
		[DispId(9)]
		[IndexerName("Attribute")]
		dynamic this[[In()] tagFMAttributeId attr_id, [In()][Optional()][MarshalAs(UnmanagedType.Struct)] object sub_id]
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(9)]
			[return: MarshalAs(UnmanagedType.Struct)]
			get;
		}

		/// <summary>
		/// Omitted object arguments are sent as Type.Missing, and an omitted reset is sent as
		/// false.
		/// </summary>
		[DispId(10)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetAttribute([In()] tagFMAttributeId attr_id, [Optional()][In()][MarshalAs(UnmanagedType.Struct)] object sub_id, [Optional()][In()][MarshalAs(UnmanagedType.Struct)] object newVal, [Optional()][In()] bool reset, [Optional()][In()][MarshalAs(UnmanagedType.Struct)] object invalidate_toolpaths);

		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetOperationType(out tagFMAttributeFeatureType pFeatureType, out tagFMAttributeOperationType pOperationType);

		[DispId(21)]
		string DepthText
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(21)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(27)]
		string MachTimeString
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(27)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(30)]
		double Depth
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(30)]
			get;
		}
	}
}
