/*
 * Flags that OnConnect and OnDisConnect cast their int argument to: 1 and 2 are connect reasons, 3
 * and 4 disconnect reasons.
 */
namespace FeatureCAM
{
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.InteropServices;

    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMAddInFlags")]
    public enum tagFMAddInFlags
    {
        eAIF_ConnectProgramStart = 1,
        eAIF_ConnectUserLoad = 2,
        eAIF_DisConnectProgramExit = 3,
        eAIF_DisConnectUserUnLoad = 4
    }
}
