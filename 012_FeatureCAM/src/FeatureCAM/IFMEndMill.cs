/*
 * Maps an end mill tool object from the host application onto a managed COM interface covering its
 * geometry, such as diameters, lengths, end radius, taper and flute count, and cutting values such
 * as depth of cut, stepover and ramp angle. Every property has a getter and a setter, each an
 * InternalCall stub that the runtime forwards to the COM object. Name is the default member
 * because it holds DispId 0.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;

namespace FeatureCAM
{

	[DefaultMember("Name"), ComImport, Guid("0EA43CC6-F5F7-4FEF-8AE2-E2664AED5267"), TypeIdentifier]
	public interface IFMEndMill : IFMTool
	{
		[DispId(0)]
		string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

		[DispId(1002)]
		double Diameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] [param: In] set; }

		[DispId(1003)]
		double ShankDiameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1003)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1003)] [param: In] set; }

		[DispId(1004)]
		double CutterLength { [MethodImpl(MethodImplOptions.InternalCall), DispId(1004)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1004)] [param: In] set; }

		[DispId(1005)]
		double OverallLength { [MethodImpl(MethodImplOptions.InternalCall), DispId(1005)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1005)] [param: In] set; }

		[DispId(1006)]
		double EndRadius { [MethodImpl(MethodImplOptions.InternalCall), DispId(1006)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1006)] [param: In] set; }

		[DispId(1007)]
		double Taper { [MethodImpl(MethodImplOptions.InternalCall), DispId(1007)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1007)] [param: In] set; }

		[DispId(1008)]
		int Flutes { [MethodImpl(MethodImplOptions.InternalCall), DispId(1008)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1008)] [param: In] set; }

		/// <summary>
		/// The ids jump from 1008 to 1017 here, so late-bound callers must use the listed values
		/// for the cutting parameters instead of counting on from the geometry ids.
		/// </summary>
		[DispId(1017)]
		double DepthOfCut { [MethodImpl(MethodImplOptions.InternalCall), DispId(1017)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1017)] [param: In] set; }

		[DispId(1018)]
		double Stepover { [MethodImpl(MethodImplOptions.InternalCall), DispId(1018)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1018)] [param: In] set; }

		/// <summary>
		/// Values cross as plain doubles, with no unit conversion in this declaration.
		/// </summary>
		[DispId(1019)]
		double RampAngle { [MethodImpl(MethodImplOptions.InternalCall), DispId(1019)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1019)] [param: In] set; }
	}
}
