/*
 * Lists coolant modes as integer codes shared with the COM type library. TypeIdentifier lets this
 * copy count as the same type as the same-named type embedded elsewhere.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [TypeIdentifier("a36fb69c-863c-4a65-84e2-221867b0d191", "FeatureCAM.tagFMCoolantType")]
    public enum tagFMCoolantType
    {
        /// <summary>
        /// eCT_NoOverride is -1, the only code below eCT_CoolantOff at 0.
        /// </summary>
        eCT_NoOverride = -1,
        eCT_CoolantOff = 0,
        eCT_Flood = 1,
        eCT_Mist = 2,
        eCT_Coolant3 = 3,
        eCT_Coolant4 = 4,
        eCT_Coolant5 = 5,
        eCT_Coolant6 = 6,
        eCT_Coolant7 = 7,
        eCT_Coolant8 = 8,
        eCT_Coolant9 = 9,
        eCT_Coolant10 = 10
    }
}
