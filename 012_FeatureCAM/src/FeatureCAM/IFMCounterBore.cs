/*
 * Exposes a counterbore tool object from the host application to managed code as a COM interface,
 * with read-write name, diameter, pilot, shank, length and flute properties. Calls go straight
 * through InternalCall stubs to the COM object. TypeIdentifier plus the Guid let this embedded
 * interface be treated as the same type as any other declaration carrying that Guid and name.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;

namespace FeatureCAM
{

	/// <summary>
	/// Early-bound calls reach COM methods by vtable slot in declaration order, so reordering or
	/// removing members shifts which COM method a call lands on.
	/// </summary>
	[DefaultMember("Name"), ComImport, Guid("B360BABF-0FAA-4837-AF40-EC8A478F72D3"), TypeIdentifier]
	public interface IFMCounterBore : IFMTool
	{
		[DispId(0)]
		string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

		[DispId(1001)]
		double Diameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)] [param: In] set; }

		[DispId(1002)]
		double PilotDiameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] [param: In] set; }

		[DispId(1003)]
		double PilotLength { [MethodImpl(MethodImplOptions.InternalCall), DispId(1003)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1003)] [param: In] set; }

		[DispId(1004)]
		double ShankDiameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1004)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1004)] [param: In] set; }

		[DispId(1005)]
		double Length { [MethodImpl(MethodImplOptions.InternalCall), DispId(1005)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1005)] [param: In] set; }

		[DispId(1006)]
		double OverallLength { [MethodImpl(MethodImplOptions.InternalCall), DispId(1006)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1006)] [param: In] set; }

		[DispId(1007)]
		int Flutes { [MethodImpl(MethodImplOptions.InternalCall), DispId(1007)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1007)] [param: In] set; }
	}
}
