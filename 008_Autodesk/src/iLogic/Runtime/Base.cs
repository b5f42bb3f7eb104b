using MC = Autodesk.Miscellaneous;
using LM = Autodesk.InventorBuilder;

namespace Autodesk.iLogic.Runtime
{
    /// <summary>
    /// Objects that can be moved by a 2D vector, with the Inventor server application passed in for
    /// the work.
    /// </summary>
    interface IMovable
    {
        /// <summary>
        /// The app argument gives implementations access to the running server for creating
        /// geometry or transforms.
        /// </summary>
        void TranslateBy(GVector2d vector, Inventor.InventorServerObject app);
    }

    /// <summary>
    /// 2D curve geometry that can report its closest point to a given point.
    /// </summary>
    interface IGCurve2d
    {
        // fetches close point on curve corresponding to given point. returns distance squared
        GPoint2d GetClosePoint(GPoint2d otherPoint, out double distanceSquared);
    }

    /// <summary>
    /// Specifies the method used to round off a fractional number to an integer
    /// </summary>
    public enum RoundingMethod
    {
        /// <summary>
        ///		Rounds a number to the nearest integer.
        ///		If the number is exactly between two integers, returns the even one.
        /// </summary>
        /// <remarks>
        ///		The following samples assume that type of RoudingMethod is Round.
        /// <p><b>Visual Basic Example</b></p>
        /// <PRE>
        ///		dim a as double = iLogicVb.RoundOff(3.3)                    ' returns 3
        ///		dim b as double = iLogicVb.RoundOff(-3.3)                   ' returns -3
        ///		dim c as double = iLogicVb.RoundOff(3.499)                  ' returns 3
        ///		dim d as double = iLogicVb.RoundOff(-3.499)                 ' returns -3
        ///		dim e as double = iLogicVb.RoundOff(3.5)                    ' returns 4
        ///		dim f as double = iLogicVb.RoundOff(4.5)                    ' returns 4
        ///		dim g as double = iLogicVb.RoundOff(4.500001)               ' returns 5
        ///		dim h as double = iLogicVb.RoundOff(-4.5)                   ' returns -4
        ///		dim i as double = iLogicVb.RoundOff(3.6)                    ' returns 4
        /// </PRE>
        /// <p><b>C# (C-Sharp) Example</b></p>
        /// <PRE>
        ///		double a = iLogicVb.RoundOff(3.3);                          // returns 3
        ///		double b = iLogicVb.RoundOff(-3.3);                         // returns -3
        ///		double c = iLogicVb.RoundOff(3.499);                        // returns 3
        ///		double d = iLogicVb.RoundOff(-3.499);                       // returns -3
        ///		double e = iLogicVb.RoundOff(3.5);                          // returns 4
        ///		double f = iLogicVb.RoundOff(4.5);                          // returns 4
        ///		double g = iLogicVb.RoundOff(4.500001);                     // returns 5
        ///		double h = iLogicVb.RoundOff(-4.5);                         // returns -4
        ///		double i = iLogicVb.RoundOff(3.6);                          // returns 4
        /// </PRE>
        /// </remarks>
        Round = 0,

        /// <summary>
        ///		Rounds a number to the greater integer.
        /// </summary>
        /// <remarks>
        ///		The following samples assume that type of RoudingMethod is RoundUp.
        /// <p><b>Visual Basic Example</b></p>
        /// <PRE>
        ///		dim a as double = iLogicVb.RoundOff(3.3)                    ' returns 4
        ///		dim b as double = iLogicVb.RoundOff(-3.3)                   ' returns -3
        ///		dim c as double = iLogicVb.RoundOff(3.499)                  ' returns 4
        ///		dim d as double = iLogicVb.RoundOff(-3.499)                 ' returns -3
        ///		dim e as double = iLogicVb.RoundOff(3.5)                    ' returns 4
        ///		dim f as double = iLogicVb.RoundOff(4.5)                    ' returns 5
        ///		dim g as double = iLogicVb.RoundOff(4.500001)               ' returns 5
        ///		dim h as double = iLogicVb.RoundOff(-4.5)                   ' returns -4
        ///		dim i as double = iLogicVb.RoundOff(3.6)                    ' returns 4
        /// </PRE>
        /// <p><b>C# (C-Sharp) Example</b></p>
        /// <PRE>
        ///		double a = iLogicVb.RoundOff(3.3);                          // returns 4
        ///		double b = iLogicVb.RoundOff(-3.3);                         // returns -3
        ///		double c = iLogicVb.RoundOff(3.499);                        // returns 4
        ///		double d = iLogicVb.RoundOff(-3.499);                       // returns -3
        ///		double e = iLogicVb.RoundOff(3.5);                          // returns 4
        ///		double f = iLogicVb.RoundOff(4.5);                          // returns 5
        ///		double g = iLogicVb.RoundOff(4.500001);                     // returns 5
        ///		double h = iLogicVb.RoundOff(-4.5);                         // returns -4
        ///		double i = iLogicVb.RoundOff(3.6);                          // returns 4
        /// </PRE>
        /// </remarks>
        RoundUp,

        /// <summary>
        ///		Rounds a number to the less integer.
        /// </summary>
        /// <remarks>
        ///		The following samples assume that type of RoudingMethod is RoundDown.
        /// <p><b>Visual Basic Example</b></p>
        /// <PRE>
        ///		dim a as double = iLogicVb.RoundOff(3.3)                    ' returns 3
        ///		dim b as double = iLogicVb.RoundOff(-3.3)                   ' returns -4
        ///		dim c as double = iLogicVb.RoundOff(3.499)                  ' returns 3
        ///		dim d as double = iLogicVb.RoundOff(-3.499)                 ' returns -4
        ///		dim e as double = iLogicVb.RoundOff(3.5)                    ' returns 3
        ///		dim f as double = iLogicVb.RoundOff(4.5)                    ' returns 4
        ///		dim g as double = iLogicVb.RoundOff(4.500001)               ' returns 4
        ///		dim h as double = iLogicVb.RoundOff(-4.5)                   ' returns -5
        ///		dim i as double = iLogicVb.RoundOff(3.6)                    ' returns 3
        /// </PRE>
        /// <p><b>C# (C-Sharp) Example</b></p>
        /// <PRE>
        ///		double a = iLogicVb.RoundOff(3.3);                          // returns 3
        ///		double b = iLogicVb.RoundOff(-3.3);                         // returns -4
        ///		double c = iLogicVb.RoundOff(3.499);                        // returns 3
        ///		double d = iLogicVb.RoundOff(-3.499);                       // returns -4
        ///		double e = iLogicVb.RoundOff(3.5);                          // returns 3
        ///		double f = iLogicVb.RoundOff(4.5);                          // returns 4
        ///		double g = iLogicVb.RoundOff(4.500001);                     // returns 4
        ///		double h = iLogicVb.RoundOff(-4.5);                         // returns -5
        ///		double i = iLogicVb.RoundOff(3.6);                          // returns 3
        /// </PRE>
        /// </remarks>
        RoundDown
    }

    /// <summary>
    /// Define how to align wether to right or to top
    /// </summary>
    internal enum Justifications
    {
        /// <summary>
        /// No alignment requested; zero is the default value of the enum, so an unset field reads
        /// as None.
        /// </summary>
        None = 0,
        /// <summary>
        /// Values are distinct single bits, but the enum has no Flags attribute, so OnRight and
        /// OnTop are meant to be used one at a time.
        /// </summary>
        OnRight = 1,
        /// <summary>
        /// Aligns toward the top edge rather than the right.
        /// </summary>
        OnTop = 2
    }
}
