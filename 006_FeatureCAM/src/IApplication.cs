/*
 * Declares a COM interface for a CAM application object, so managed code can call into the running
 * application through it. Each member carries a dispatch ID (DispId). Calls go through the
 * runtime's COM marshaling, which turns strings into BSTRs and passes interface pointers, such as
 * the active document, command bars and post options. InterfaceFlags is the only property with a
 * setter. GetTurnTurretInfo returns its results through out parameters.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FeatureCAM
{
    /// <summary>
    /// This GUID, together with TypeIdentifier, is how the runtime matches this declaration to the
    /// real COM interface, so it must stay unchanged.
    /// </summary>
    [Guid("2A1E61AA-E224-4C5E-872B-9EDA2E28C2A7")]
    [TypeIdentifier]
    [ComImport]
    [DefaultMember("Name")]
    public interface IApplication
    {
        [DispId(0)]
        string Name
        {
            // InternalCall means the accessor has no managed body; the runtime forwards the call
            // to the COM object.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(7)]
        IMFGDocument ActiveDocument
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(7)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(19)]
        string Version
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(19)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(26)]
        tagFMUIType InterfaceFlags
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(26)]
            get;
            // Because of the In marker, the new flags value goes only from the caller into the COM
            // object.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(26)]
            [param: In]
            set;
        }

        [DispId(27)]
        tagFMUIType DongleFlags
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(27)]
            get;
        }

        [DispId(29)]
        FMCmdBars CommandBars
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(29)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// The turret is the only input; availability, ID, spindle access and tool capabilities
        /// come back through out parameters. These are marked optional in the COM metadata.
        /// </summary>
        [DispId(73)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetTurnTurretInfo([In] tagFMTurretType turret, [Optional] out bool available, [Optional] out tagFMTurretIDType turret_id, [Optional] out bool access_main, [Optional] out bool access_sub, [Optional] out bool live_tools, [Optional] out bool baxis_tools);

        [DispId(80)]
        FMPostOptionsMill PostOptionsMill
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(80)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(81)]
        FMPostOptionsTurn PostOptionsTurn
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(81)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(82)]
        FMPostOptionsWire PostOptionsWire
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(82)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(114)]
        tagFMTurningInputMode TurningInputMode
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(114)]
            get;
        }

        [DispId(134)]
        string CurrentLanguage
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(134)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// The add-in name is passed into the call as a BSTR.
        /// </summary>
        [DispId(149)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AnalyticsAddin([In, MarshalAs(UnmanagedType.BStr)] string addin_name);
    }
}
