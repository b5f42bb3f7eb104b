/*
 * Describes a reamer tool as a COM interface derived from IFMTool, and every property can be read
 * and written. Sizes, lengths and taper are doubles, the flute count is an integer, and the name
 * is a BSTR string.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace FeatureCAM
{
	[Guid("8213A4CC-0AD9-4378-A55C-F806E1A4E9F3")]
	[TypeIdentifier]
	[ComImport]
	[DefaultMember("Name")]
	public interface IFMReam : IFMTool
	{
		/// <summary>
		/// DispId 0 makes Name the default member, matching DefaultMember, so late-bound code that
		/// reads the object's value gets its name.
		/// </summary>
		[DispId(0)]
		string Name
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// The reamer numbers its geometry DispIds 1001 to 1006 in order. The same numbers stand
		/// for other properties on the other tool interfaces, so they must not be copied from one
		/// interface to another.
		/// </summary>
		[DispId(1001)]
		double Diameter
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1001)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1001)]
			[param: In]
			set;
		}

		[DispId(1002)]
		double ShankDiameter
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1002)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1002)]
			[param: In]
			set;
		}

		[DispId(1003)]
		double Length
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1003)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1003)]
			[param: In]
			set;
		}

		[DispId(1004)]
		double OverallLength
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1004)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1004)]
			[param: In]
			set;
		}

		[DispId(1005)]
		int Flutes
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1005)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1005)]
			[param: In]
			set;
		}

		[DispId(1006)]
		double Taper
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1006)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1006)]
			[param: In]
			set;
		}
	}
}
