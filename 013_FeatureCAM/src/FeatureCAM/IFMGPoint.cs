/*
 * Declares the COM interface for point geometry, whose single call returns the point's X, Y and Z
 * coordinates through out parameters, each marked optional.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [ComImport, Guid("0115FE72-A893-4228-BF33-F55CEFF0C0B8")]
    public interface IFMGPoint : IFMGeom
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1001)]
        void GetLocation([Optional] out double X, [Optional] out double Y, [Optional] out double Z);
    }
}
