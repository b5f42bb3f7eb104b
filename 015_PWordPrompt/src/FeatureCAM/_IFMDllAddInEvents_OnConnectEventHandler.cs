/*
 * Delegate for add-in connect events, given the host application as IDispatch and a flag giving
 * the connect reason.
 */
using System.Runtime.InteropServices;
#pragma warning disable 1591

namespace FeatureCAM {
    [ComVisible(false)]
    [ComConversionLoss]
    public delegate void _IFMDllAddInEvents_OnConnectEventHandler([In][MarshalAs(UnmanagedType.IDispatch)] object Application, [In]tagFMAddInFlags flags);
}
