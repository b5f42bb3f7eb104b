/*
 * Declares a COM interface bound by dispatch ID: a read-only name, an attribute read keyed by
 * attribute ID, and an attribute write that adds an optional new value, reset flag and
 * toolpath-invalidation argument.
 */
using System.Runtime.InteropServices;
using System;
using System.Runtime.CompilerServices;
#pragma warning disable 1591

namespace FeatureCAM
{
    [Guid("AA4B8E71-02F0-4656-B5A5-02D9A985F92D")]
    [ComImport()]
    public interface IFMOperation
    {
        [DispId(0)]
        string Name {[DispId(0)][return: MarshalAs(UnmanagedType.BStr)][MethodImpl(MethodImplOptions.InternalCall)] get;}

        /// <summary>
        /// IndexerName makes this indexer appear as a property called Attribute, and because sub_id
        /// is optional, callers may pass only the attribute ID.
        /// </summary>
        [DispId(9)]
        [IndexerName("Attribute")]
        object this[[In]tagFMAttributeId attr_id, [Optional][In][MarshalAs(UnmanagedType.Struct)]object sub_id]{[DispId(9)][return: MarshalAs(UnmanagedType.Struct)][MethodImpl(MethodImplOptions.InternalCall)] get;}

        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetAttribute([In]tagFMAttributeId attr_id, [Optional][In][MarshalAs(UnmanagedType.Struct)]object sub_id, [Optional][In][MarshalAs(UnmanagedType.Struct)]object newVal, [Optional][In]bool reset, [Optional][In][MarshalAs(UnmanagedType.Struct)]object invalidate_toolpaths);
    }
}
