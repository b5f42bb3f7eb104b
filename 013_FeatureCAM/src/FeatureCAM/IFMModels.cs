/*
 * Declares the COM collection of models returned by IFMDocument.Models, read through Item and
 * Count and walked with foreach through IEnumerable.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [ComImport, Guid("6972991E-B666-479A-8FDA-731F78185306"), DefaultMember("Item")]
    public interface IFMModels : System.Collections.IEnumerable
    {
        /// <summary>
        /// Item is the default member, and its index travels as a VARIANT, so the COM server
        /// decides which kinds of key it accepts.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IFMModel Item([In, MarshalAs(UnmanagedType.Struct)] object index);

        [DispId(2)] int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(2)] get; }
    }
}
