/*
 * Gives managed code read-only access to a host document's name, setups, active setup and stock,
 * each object returned as a COM interface pointer, plus one call that renders a tool to a bitmap
 * file.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;

namespace FeatureCAM
{

	[DefaultMember("Name"), ComImport, Guid("2977D4C3-99FB-4B34-9231-372C8D334BCA"), TypeIdentifier]
	public interface IFMDocument : IMFGDocument
	{
		[DispId(0)] string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; }
		[DispId(1007)] FMSetups Setups { [MethodImpl(MethodImplOptions.InternalCall), DispId(1007)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		[DispId(1014)] FMSetup ActiveSetup { [MethodImpl(MethodImplOptions.InternalCall), DispId(1014)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		[DispId(1018)] FMStock Stock { [MethodImpl(MethodImplOptions.InternalCall), DispId(1018)] [return: MarshalAs(UnmanagedType.Interface)] get; }

		/// <summary>
		/// The bitmap path is sent as a BSTR and the tool as an interface pointer; C# callers that
		/// omit options pass 0.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(1079)]
		void DrawToolToBMPFile([In, MarshalAs(UnmanagedType.BStr)] string bmp_name, [In] int bmp_width, [In] int bmp_height, [In, MarshalAs(UnmanagedType.Interface)] IFMTool Tool, [In] int options = 0);

	}
}
