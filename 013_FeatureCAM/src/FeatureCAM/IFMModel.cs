/*
 * Declares the base COM interface for a document's models, with a readable and writable name and a
 * delete call; IFMCurve builds on it and IFMModels returns it.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [ComImport, DefaultMember("Name"), Guid("862CE427-587C-4CA5-A247-766C53A06A34")]
    public interface IFMModel
    {
        [DispId(0)] string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

        /// <summary>
        /// invalidate_toolpaths defaults to true, so a call that omits it passes true.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        void Delete([In] bool invalidate_toolpaths = true);
    }
}
