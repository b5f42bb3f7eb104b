/*
 * Describes a rounding mill tool as a COM interface derived from IFMTool. It has a read-write
 * name, inner and outer diameters, shank diameter, tooth count, radius, overall length and
 * tip-to-shoulder length. Each property maps to a DispId that the COM object resolves, so every
 * read and write goes directly to the COM object.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace FeatureCAM
{
	[Guid("6F70FEF6-F9A8-43B6-B6A5-428F5EA1BA60")]
	[TypeIdentifier()]
	[ComImport()]
	[DefaultMember("Name")]
	public interface IFMRoundingMill : IFMTool
	{
		[DispId(0)]
		string Name
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[param: In()]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// Two diameters, inner and outer, sit at DispIds 1001 and 1002. This interface adds no
		/// check on how the two values relate.
		/// </summary>
		[DispId(1001)]
		double InnerDiameter
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1001)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1001)]
			[param: In()]
			set;
		}

		[DispId(1002)]
		double OuterDiameter
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1002)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1002)]
			[param: In()]
			set;
		}

		[DispId(1003)]
		double ShankDiameter
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1003)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1003)]
			[param: In()]
			set;
		}

		[DispId(1004)]
		int Teeth
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1004)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1004)]
			[param: In()]
			set;
		}

		[DispId(1005)]
		double Radius
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1005)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1005)]
			[param: In()]
			set;
		}

		[DispId(1006)]
		double OverallLength
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1006)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1006)]
			[param: In()]
			set;
		}

		/// <summary>
		/// DispId 1009 comes after 1006 because the numbers are set by the COM server; they are not
		/// a sequence to be filled in.
		/// </summary>
		[DispId(1009)]
		double TipToShoulderLength
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1009)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1009)]
			[param: In()]
			set;
		}
	}
}
