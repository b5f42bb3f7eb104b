/*
 * Declares the COM-imported chamfer mill tool interface, so managed code can read and write the
 * tool's name, diameters, tip radius, lengths and tooth count on an object supplied by the host
 * application. Each accessor is an InternalCall stub that the runtime forwards to the COM object.
 * The DispId on each member is the identifier used for late-bound IDispatch calls.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;

namespace FeatureCAM
{

	[DefaultMember("Name"), ComImport, Guid("15C43DF6-3721-48B1-9EAB-3A685012C488"), TypeIdentifier]
	public interface IFMChamferMill : IFMTool
	{
		/// <summary>
		/// DispId 0 is the COM default value member, which is why DefaultMember names Name; the
		/// string crosses as a BSTR in both directions.
		/// </summary>
		[DispId(0)]
		string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

		[DispId(1001)]
		double InnerDiameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)] [param: In] set; }

		[DispId(1002)]
		double OuterDiameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] [param: In] set; }

		[DispId(1003)]
		double TipRadius { [MethodImpl(MethodImplOptions.InternalCall), DispId(1003)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1003)] [param: In] set; }

		[DispId(1004)]
		double ShankDiameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1004)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1004)] [param: In] set; }

		[DispId(1005)]
		double OverallLength { [MethodImpl(MethodImplOptions.InternalCall), DispId(1005)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1005)] [param: In] set; }

		[DispId(1006)]
		int NumberOfTeeth { [MethodImpl(MethodImplOptions.InternalCall), DispId(1006)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1006)] [param: In] set; }
	}
}
