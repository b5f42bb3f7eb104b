/*
 * Describes a plunge mill tool as a COM interface derived from IFMTool. An IFMTool returned by
 * IFMOperation.Tool can therefore be cast to it when the COM object supports this interface;
 * otherwise the cast throws. Every property here is read-write. Lengths and diameters are doubles,
 * and the insert count is an integer.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace FeatureCAM
{
	[Guid("1674ED06-9D86-48F9-8A5E-7A9E37D4E4DD")]
	[TypeIdentifier()]
	[ComImport()]
	[DefaultMember("Name")]
	public interface IFMPlungeMill : IFMTool
	{
		/// <summary>
		/// Name is declared again here with DispId 0 so that it is this interface's default member,
		/// as DefaultMember states.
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
			[param: In()]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// The geometry DispIds start at 1001 and are not consecutive. Each number must match the
		/// COM server's, or a call reaches a different member.
		/// </summary>
		[DispId(1001)]
		double Diameter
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
		double CutterLength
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
		double OverallLength
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1003)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1003)]
			[param: In()]
			set;
		}

		[DispId(1005)]
		double ShankDiameter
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
		int NumberOfInserts
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1006)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1006)]
			[param: In()]
			set;
		}

		[DispId(1008)]
		double InsertLength
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1008)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1008)]
			[param: In()]
			set;
		}
	}
}
