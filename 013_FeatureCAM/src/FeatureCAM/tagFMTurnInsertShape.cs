/*
 * Lists turning insert shapes as integer codes shared with the COM type library, with
 * TypeIdentifier marking the enum for type equivalence.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMTurnInsertShape")]
    public enum tagFMTurnInsertShape
    {
        eTIS_Round = 0,
        eTIS_Square = 1,
        eTIS_Triangle = 2,
        eTIS_Dia_35 = 3,
        eTIS_Dia_55 = 4,
        eTIS_Dia_80 = 5,
        eTIS_Trigon = 6,
        eTIS_CustomDiamond = 7,
        eTIS_GrooveCut = 8,
        eTIS_Thread = 9,
        /// <summary>
        /// eTIS_None is declared last but holds -1, below every other member.
        /// </summary>
        eTIS_None = -1
    }
}
