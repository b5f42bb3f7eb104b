/*
 * Presents a lathe tool from the host as a COM interface whose name, holder length, insert tip
 * radius and holder orientation are read and written through InternalCall stubs that forward to
 * the COM object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;

namespace FeatureCAM
{

	[DefaultMember("Name"), ComImport, Guid("D845A85B-2643-4E8B-A98F-869AB3ADBCEB"), TypeIdentifier]
	public interface IFMLatheTool : IFMTool
	{
		[DispId(0)]
		string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

		[DispId(1007)]
		double HolderLength { [MethodImpl(MethodImplOptions.InternalCall), DispId(1007)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1007)] [param: In] set; }

		[DispId(1014)]
		double InsertTipRadius { [MethodImpl(MethodImplOptions.InternalCall), DispId(1014)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1014)] [param: In] set; }

		/// <summary>
		/// HolderOrientation carries no MarshalAs, so the enum crosses as its underlying integer
		/// value.
		/// </summary>
		[DispId(1016)]
		tagFMTurnHolderOrientation HolderOrientation { [MethodImpl(MethodImplOptions.InternalCall), DispId(1016)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1016)][param: In] set; }
	}
}
