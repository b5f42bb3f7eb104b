/*
 * Wraps the COM collection of setups. Count gives its size, Item returns one FMSetup for a boxed
 * index that is marshalled as a VARIANT, and foreach works through IEnumerable.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace FeatureCAM
{
	[Guid("73F47AB5-D08B-4B79-A8E3-9CB2C0E9BDA1")]
	[TypeIdentifier]
	[ComImport]
	[DefaultMember("Item")]
	public interface IFMSetups : IEnumerable
	{
		[DispId(0)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		FMSetup Item([In] [MarshalAs(UnmanagedType.Struct)] object index);

		[DispId(1)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
		}
	}
}
