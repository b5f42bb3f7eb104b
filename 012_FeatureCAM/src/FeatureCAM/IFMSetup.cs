/*
 * Exposes a setup through COM. Its name, fixture id, part name and enabled flag can be read and
 * written, while its type and features are read-only. Activate takes no arguments and returns
 * nothing. The methods at DispIds 17 and 20 return results only through out parameters, so callers
 * must supply variables to receive them.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace FeatureCAM
{
	[Guid("A7F7A837-265B-4BA0-B4B7-86D11F9CA061")]
	[TypeIdentifier]
	[ComImport]
	[DefaultMember("Name")]
	public interface IFMSetup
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
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		[DispId(1)]
		tagFMSetupType Type
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
		}

		[DispId(3)]
		string FixtureID
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// Features comes back as an interface pointer wrapped in an FMFeatures object, which is
		/// how the setup's features are reached.
		/// </summary>
		[DispId(4)]
		FMFeatures Features
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(4)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(5)]
		bool Enabled
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(5)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(5)]
			[param: In]
			set;
		}

		[DispId(9)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Activate();

		[DispId(14)]
		string PartName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(14)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(14)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		[DispId(17)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetMachineSimLocation(out double X, out double Y, out double Z);

		/// <summary>
		/// The time comes back as four separate integers rather than one value, so callers combine
		/// the parts themselves.
		/// </summary>
		[DispId(20)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void TotalMachineTime(out int hours, out int minutes, out int seconds, out int tenth_second);
	}
}
