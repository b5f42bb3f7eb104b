/*
 * Declares the COM interface for an open document, layered on IMFGDocument. It gives access to the
 * document's tool crib, its model and curve collections, and a file import call.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [ComImport, DefaultMember("Name"), Guid("2977D4C3-99FB-4B34-9231-372C8D334BCA")]
    public interface IFMDocument : IMFGDocument
    {
        /// <summary>
        /// Name is read-only, as in IMFGDocument, and hides that base property under the same
        /// DispId 0.
        /// </summary>
        [DispId(0)] new string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        
        [DispId(34)] FMToolCrib ActiveToolCribObj { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(34)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1001)] IFMModels Models { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1001)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1003)] FMCurves curves { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1003)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        
        /// <summary>
        /// The import type is an optional VARIANT, so callers may leave it out and pass only the
        /// file name.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1060)]
        void SilentImport([In, MarshalAs(UnmanagedType.BStr)] string filename, [In, Optional, MarshalAs(UnmanagedType.Struct)] object FMImportType);
    }
}
