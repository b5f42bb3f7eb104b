/*
 * Declares the COM interface for line geometry. Its only call returns both endpoints as XYZ
 * triples, plus a clipped flag for each endpoint.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [ComImport, Guid("08544EA0-D38A-4CB0-9DC7-52D7E58786E8")]
    public interface IFMGLine : IFMGeom
    {
        /// <summary>
        /// pt1_is_clipped pairs with the first triple and pt2_is_clipped with the second.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1001)]
        void GetEndpoints([Optional] out double pX1, [Optional] out double pY1, [Optional] out double pZ1, [Optional] out double pX2, [Optional] out double pY2, [Optional] out double pZ2, [Optional] out bool pt1_is_clipped, [Optional] out bool pt2_is_clipped);
    }
}
