/*
 * Describes the host's face mill tool as a COM interface with read-write name, diameter, teeth,
 * effective diameter and tip radius, each accessor being an InternalCall stub that forwards to the
 * COM object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;

namespace FeatureCAM
{

	[DefaultMember("Name"), ComImport, Guid("5E2CAB44-2035-48B0-97A9-F116701A9C22"), TypeIdentifier]
	public interface IFMFaceMill : IFMTool
	{
		[DispId(0)]
		string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

		[DispId(1001)]
		double Diameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)] [param: In] set; }

		[DispId(1004)]
		int Teeth { [MethodImpl(MethodImplOptions.InternalCall), DispId(1004)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1004)] [param: In] set; }

		/// <summary>
		/// EffectiveDiameter has its own DispId and setter, separate from Diameter at 1001, so
		/// nothing in this declaration ties the two values together.
		/// </summary>
		[DispId(1007)]
		double EffectiveDiameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1007)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1007)] [param: In] set; }

		[DispId(1008)]
		double TipRadius { [MethodImpl(MethodImplOptions.InternalCall), DispId(1008)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1008)] [param: In] set; }
	}
}
