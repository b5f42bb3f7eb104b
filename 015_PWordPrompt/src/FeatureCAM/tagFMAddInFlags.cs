/*
 * Lists why an add-in connects or disconnects: values 1 and 2 are connect reasons, and 3 and 4 are
 * disconnect reasons.
 */
using System;
using System.Runtime.InteropServices;
#pragma warning disable 1591

namespace FeatureCAM {
    [Serializable]
    [TypeLibType(0x1002)]
    public enum tagFMAddInFlags {
        eAIF_ConnectProgramStart = 1,
        eAIF_ConnectUserLoad = 2,
        eAIF_DisConnectProgramExit = 3,
        eAIF_DisConnectUserUnLoad = 4,
    }
}
