/*
 * Declares the COM interface for a model object; each call is forwarded to the COM object, which
 * exposes only a read-write name passed as a BSTR.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace FeatureCAM
{
	[Guid("862CE427-587C-4CA5-A247-766C53A06A34")]
	[TypeIdentifier()]
	[ComImport()]
	[DefaultMember("Name")]
	public interface IFMModel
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
	}
}
