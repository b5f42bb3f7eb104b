/*
 * Lists turning holder orientations as integer codes shared with the COM type library, with
 * TypeIdentifier marking the enum for type equivalence.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMTurnHolderOrientation")]
    public enum tagFMTurnHolderOrientation
    {
        eTHO_NW = 0,
        eTHO_NE = 1,
        eTHO_WN = 2,
        eTHO_WS = 3,
        eTHO_SW = 4,
        eTHO_SE = 5,
        eTHO_EN = 6,
        eTHO_ES = 7,
        /// <summary>
        /// No member has the value 8.
        /// </summary>
        eTHO_NEUTRAL = 9
    }
}
