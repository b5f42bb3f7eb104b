/*
 * Declares the COM interface for a curve model. The runtime's COM interop carries each call to the
 * unmanaged object, so no managed code implements it. It extends IFMModel and adds a call that
 * produces a temporary geometric curve.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [ComImport, Guid("D0DE37E9-4E20-49D4-8F15-1C5613B7D831"), DefaultMember("Name")]
    public interface IFMCurve : IFMModel
    {
        /// <summary>
        /// Name and Delete repeat IFMModel's members with the same DispIds, and Name stays this
        /// interface's default member.
        /// </summary>
        [DispId(0)] new string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        void Delete([In] bool invalidate_toolpaths = true);
        
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1007)]
        [return: MarshalAs(UnmanagedType.Interface)]
        FMGCurve MakeTempCurve();
    }
}
