/*
 * Lists turning tool types as integer codes 0 through 9 in declaration order, shared with the COM
 * type library and marked by TypeIdentifier for type equivalence.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMTurnToolType")]
    public enum tagFMTurnToolType
    {
        eTTT_ODTurning = 0,
        eTTT_IDTurning = 1,
        eTTT_Cutoff = 2,
        eTTT_IDGroove = 3,
        eTTT_ODGroove = 4,
        eTTT_FaceGroove = 5,
        eTTT_IDThread = 6,
        eTTT_ODThread = 7,
        eTTT_BarFeed = 8,
        eTTT_BarPull = 9
    }
}
