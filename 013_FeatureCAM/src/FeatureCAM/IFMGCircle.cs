/*
 * Declares the COM interface for circle geometry, which returns its center and endpoint
 * coordinates through out parameters.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [ComImport, Guid("840A21CD-B12A-4A95-BA14-55BD751E97FC")]
    public interface IFMGCircle : IFMGeom
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1002)]
        void GetCenter(out double pX, out double pY, out double pZ);
        
        /// <summary>
        /// Fills two XYZ triples, the first and second endpoint, and sets the has_endpoints flag
        /// alongside them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1006)]
        void GetEndpoints([Optional] out double pX1, [Optional] out double pY1, [Optional] out double pZ1, [Optional] out double pX2, [Optional] out double pY2, [Optional] out double pZ2, [Optional] out bool has_endpoints);
    }
}
