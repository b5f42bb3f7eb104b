namespace FeatureCAM
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Diagnostics.Contracts;
    using System.Drawing.Design;
    using System.Reflection;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>The IFMBackBore interface provides access to Back Bore tools.</summary>
    /// <remarks>
    ///     <note type="note">
    ///           A tool in FC, regardless of its type, maintains a list of tool points.
    ///           There is no IFMToolPoint object accessible through the script. In the
    ///           method descriptions, the tool point is referred to as a "tool".
    ///       </note>
    /// </remarks>
    [ComImport]
    [Guid("C4ED5E88-8741-4173-AE77-09A309DC5FA7")]
    [DefaultMember("Name")]
    public interface IFMBackBore : IFMTool
    {
        //
        // Properties
        //

        /// <summary>Gets or sets the Name.</summary>
        [DispId(0)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }

        /// <summary>Gets or sets the HD value (head tool diameter) of the tool.</summary>
        [DispId(0x3e9)]
        double Diameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3e9)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3e9)] [param: In] set; }

        /// <summary>Gets or sets the value of SD (shank diameter) for the specified tool.
        /// </summary>
        [DispId(0x3ea)]
        double ShankDiameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ea)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ea)] [param: In] set; }

        /// <summary>Sets or gets the value of L (length) for the specified tool.</summary>
        [DispId(0x3eb)]
        double Length { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3eb)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3eb)] [param: In] set; }

        /// <summary>Sets or gets the value of OL (overall length) for the specified tool.
        /// </summary>
        [DispId(0x3ec)]
        double OverallLength { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ec)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ec)] [param: In] set; }

        /// <summary>Sets or gets the value of R (tip radius) for the specified tool.</summary>
        [DispId(0x3ed)]
        double TipRadius { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ed)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ed)] [param: In] set; }
    }
}
