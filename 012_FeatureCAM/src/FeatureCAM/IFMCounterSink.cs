/*
 * Wraps the host's countersink tool as a COM interface whose name, shank diameter, overall length
 * and flute count are read and written through InternalCall stubs that forward to the COM object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;

namespace FeatureCAM
{

	[DefaultMember("Name"), ComImport, Guid("376CFC61-C587-4049-9651-D727B976BE7F"), TypeIdentifier]
	public interface IFMCounterSink : IFMTool
	{
		[DispId(0)]
		string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

		/// <summary>
		/// The DispIds skip 1001 and 1004, so late-bound callers must use these exact ids rather
		/// than assume a sequence.
		/// </summary>
		[DispId(1002)]
		double ShankDiameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)] [param: In] set; }

		[DispId(1003)]
		double OverallLength { [MethodImpl(MethodImplOptions.InternalCall), DispId(1003)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1003)] [param: In] set; }

		[DispId(1005)]
		int Flutes { [MethodImpl(MethodImplOptions.InternalCall), DispId(1005)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1005)] [param: In] set; }
	}
}
