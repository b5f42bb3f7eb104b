/*
 * Declares a late-bound COM dispatch interface that reads and writes one axis offset, chosen by an
 * offset type passed as a VARIANT and an integer number.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Eureka
{
	/// <summary>
	/// Calls go through IDispatch::Invoke by DispId, so these IDs must match the server's.
	/// </summary>
	[Guid("7F4CE219-F5BC-4A1C-A3C7-EB585679061A")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[ComImport]
	public interface IEurekaControllerAxisDisp
	{
		[DispId(8)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		double GetAxisOffset([MarshalAs(UnmanagedType.Struct)] [In] object offsetType, [In] [MarshalAs(UnmanagedType.I4)] int OffsetNumber);

		/// <summary>
		/// Takes the same offsetType and OffsetNumber pair as GetAxisOffset.
		/// </summary>
		[DispId(9)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetAxisOffset([MarshalAs(UnmanagedType.Struct)] [In] object offsetType, [In] [MarshalAs(UnmanagedType.I4)] int OffsetNumber, [In] double NewValue);
	}
}
