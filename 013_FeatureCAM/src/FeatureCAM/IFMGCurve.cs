/*
 * Declares the COM interface for curve geometry, which turns a curve into a collection of geometry
 * objects, either as points along the curve or as geometry elements.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [ComImport, Guid("CF778303-58D4-4A21-944D-39EFF991AE27")]
    public interface IFMGCurve : IFMGeom
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1007)]
        [return: MarshalAs(UnmanagedType.Interface)]
        FMGeoms PointsOnCurve([In] double Tolerance);

        /// <summary>
        /// isMetric defaults to false when the caller omits it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1009)]
        [return: MarshalAs(UnmanagedType.Interface)]
        FMGeoms ToGeometry([In] bool isMetric = false);
    }
}
