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

    /// <summary>The IFMBoringBar interface provides access to boring bar tools.</summary>
    /// <remarks>
    ///     <note type="note">
    ///           A tool in FC, regardless of its type, maintains a list of tool points.
    ///           There is no IFMToolPoint object accessible through the script. In the
    ///           method descriptions, the tool point is referred to as a "tool".
    ///       </note>
    /// </remarks>
    [ComImport]
    [Guid("DF3FAA98-3BA5-4925-9DCD-D9CD9CCEA10A")]
    [DefaultMember("Name")]
    public interface IFMBoringBar : IFMTool
    {
        //
        // Properties
        //

        /// <summary>Gets or sets the Name.</summary>
        [DispId(0)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }

        /// <summary>Gets or sets the value of HD (head tool diameter) for the specified tool.
        /// </summary>
        [DispId(0x3e9)]
        double Diameter { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3e9)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3e9)] [param: In] set; }

        /// <summary>Sets or gets the value of L (length) for the specified tool.</summary>
        [DispId(0x3ea)]
        double Length { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ea)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ea)] [param: In] set; }

        /// <summary>Sets or gets the value of R (tip radius/corner radius) for the specified tool.</summary>
        [DispId(0x3eb)]
        double TipRadius { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3eb)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3eb)] [param: In] set; }
    }
}
