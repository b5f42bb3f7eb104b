/*
 * Delegate for add-in disconnect events; it receives only the flag giving the disconnect reason.
 */
using System.Runtime.InteropServices;
#pragma warning disable 1591

namespace FeatureCAM {
    [ComVisible(false)]
    [ComConversionLoss]
    public delegate void _IFMDllAddInEvents_OnDisConnectEventHandler([In]tagFMAddInFlags flags);
}
