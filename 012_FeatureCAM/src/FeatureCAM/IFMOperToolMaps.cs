/*
 * Wraps a COM collection of tool-map entries. Item fetches one entry by an index passed as a
 * VARIANT, Count gives the size, and IEnumerable lets foreach walk the collection.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace FeatureCAM
{
	[Guid("FBAA15B3-8BD8-4C25-965C-40C2F2CDABBC")]
	[TypeIdentifier()]
	[ComImport()]
	[DefaultMember("Item")]
	public interface IFMOperToolMaps : IEnumerable
	{
		[DispId(0)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		FMOperToolMap Item([In()][MarshalAs(UnmanagedType.Struct)] object index);

		[DispId(1)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
		}
	}
}
