namespace Autodesk.iLogic.Runtime {
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    
    /// <summary>
    /// Converts display-independent values to form-specific values, and vice versa.
    /// </summary>
    public class DpiConverter {
        //input values:
        readonly double dpiX; // Logical dots per inch (can be thought of as the number of pixel on a ruler)
        readonly double dpiY;
        const double StandardDpi = 96; // Dots per image per inch without scaling. Matches default setting on Windows 7
        
        double dipToPixelsX; // Provides input-to-output scaling values.
        double dipToPixelsY;
        
        /// <summary>
        /// Initialize an object in which DPI unit values can be converted into pixel
        /// values according to the dots per inch (DPI) of the environment.
        /// </summary>
        /// <param name="c">Any Control that is currently rendered must be passed in - see remarks.</param>
        /// <remarks>
        /// The pixel resolution (DPI) of a given monitor doesn't change.
        /// However, the value returned by Graphics.DPI does, depending
        /// upon how the application is rendered. Typically, this is done
        /// at startup, before a form is displayed, in which case any Control
        /// will do.
        /// </remarks>
        public DpiConverter(Control c) {
            // The DPI is read from the control's Graphics at construction and not refreshed later;
            // the Graphics is disposed once read.
            using (Graphics g = c.CreateGraphics())
            {
                dpiX = g.DpiX;
                dpiY = g.DpiY;
            }

            // The factor is relative to 96 DPI: at 144 DPI each device-independent pixel becomes
            // 1.5 pixels.
            dipToPixelsX = dpiX / StandardDpi;
            dipToPixelsY = dpiY / StandardDpi;
        }
        
        /// <summary>
        /// Initialize an object in which DPI unit values can be converted into pixel
        /// values according to previously determined conversion factors.
        /// </summary>
        /// <param name="conversionFactors">Conversion factors to convert input values to output values.</param>
        public DpiConverter(double[] conversionFactors) {
            // Expects at least two elements, X then Y, the order produced by
            // DipToPixelsConversionFactors; the DPI is rebuilt from them so both views stay
            // consistent.
            this.dipToPixelsX = conversionFactors[0];
            this.dipToPixelsY = conversionFactors[1];
            this.dpiX = dipToPixelsX * StandardDpi;
            this.dpiY = dipToPixelsY * StandardDpi;
        }
        
        /// <summary>
        /// Initialize an object in which DPI unit values can be converted into pixel
        /// values according to the dots per inch of the standard environment. Refer
        /// to remarks of the Control constructor if you do not wish to use the system
        /// default.
        /// </summary>
        /// <remarks>
        /// The standard environment uses 96 dots per inch which is also the "zero point"
        /// for conversion.
        /// </remarks>
        public DpiConverter() {
            // A factor of 1 makes every conversion an identity.
            this.dipToPixelsX = 1;
            this.dipToPixelsY = 1;
            this.dpiX = StandardDpi;
            this.dpiY = StandardDpi;
        }
        
        /// <summary>
        /// Return the equivalent number of pixels for the given input number of 
        /// device independent pixels (DIP), according to the specified dots per inch.
        /// </summary>
        /// <param name="dip">Value to convert from system independent units to displayed
        /// pixels.</param>
        /// <param name="dotsPerInch">Resolution in terms of pixels per inch.</param>
        /// <returns>Integer value of pixels</returns>
        public static int DipToPixels(int dip, double dotsPerInch) {
            double pixelsPerDip = dotsPerInch / StandardDpi; // Inches are a constant of our environment
            // Truncates toward zero rather than rounding: 15 DIP at 120 DPI is 18.75 and becomes
            // 18.
            int pixels = (int)(dip * pixelsPerDip); // Convert to output value (truncate)
            return pixels;
        }
        
        /// <summary>
        /// Return the equivalent number of pixels for the given input number of 
        /// device independent pixels (DIP), according to the specified dots per inch.
        /// </summary>
        /// <param name="dip">Value to convert from system independent units to displayed
        /// pixels.</param>
        /// <param name="dotsPerInch">Resolution in terms of pixels per inch.</param>
        /// <returns>Integer value of pixels</returns>
        public static int DipToPixels(int dip, float dotsPerInch) {
            return DipToPixels(dip, (double) dotsPerInch);
        }
        
        /// <summary>
        /// Return the equivalent number of pixels for the given input number of 
        /// device independent pixels (DIP).
        /// </summary>
        /// <param name="dip">Value to convert from system independent units to displayed
        /// pixels.</param>
        /// <returns>Integer value of pixels</returns>
        public int DipToPixelsInX(int dip) {
            return DipToPixels(dip, this.dpiX);
        }
        
        /// <summary>
        /// Return the equivalent number of pixels for the given input number of 
        /// device independent pixels (DIP).
        /// </summary>
        /// <param name="dip">Value to convert from system independent units to displayed
        /// pixels.</param>
        /// <returns>Integer value of pixels</returns>
        public int DipToPixelsInY(int dip) {
            return DipToPixels(dip, this.dpiY);
        }
        
        /// <summary>
        /// Convert a size value of pixels to a device-independent size value.
        /// </summary>
        /// <param name="size">A size value is displayed pixels.</param>
        /// <returns>A size value in device-independent pixels.</returns>
        public Size SizeToDip(Size size) {
            // Dividing by the factor and truncating means a round trip can lose a pixel: width 100
            // at factor 1.5 gives 66, and 66 back gives 99.
            return new Size((int)(size.Width / this.dipToPixelsX), (int)(size.Height / this.dipToPixelsY));
        }
        
        /// <summary>
        /// Convert a point value of pixels to a device-independent point value.
        /// </summary>
        /// <param name="point">A point value is displayed pixels.</param>
        /// <returns>A point value in device-independent pixels.</returns>
        public Point PointToDip(Point point) {
            return new Point((int)(point.X / this.dipToPixelsX), (int)(point.Y / this.dipToPixelsY));
        }
        
        /// <summary>
        /// Convert a device-independent size value to a size value of rendered pixels.
        /// </summary>
        /// <param name="size">A device-independent size.</param>
        /// <returns>A size value in rendered pixels.</returns>
        public Size SizeFromDip(Size size) {
            return new Size((int)(size.Width * this.dipToPixelsX), (int)(size.Height * this.dipToPixelsY));
        }
        
        /// <summary>
        /// Convert a device-independent point value to a point value of rendered pixels.
        /// </summary>
        /// <param name="point">A device-independent point.</param>
        /// <returns>A point value in rendered pixels.</returns>
        public Point PointFromDip(Point point) {
            return new Point((int)(point.X * this.dipToPixelsX), (int)(point.Y * this.dipToPixelsY));
        }
        
        /// <summary>
        /// Return the conversion factors for a given DPI input to pixels.
        /// </summary>
        /// <returns>Conversion factors for a given DPI input to pixels.</returns>
        public double[] DipToPixelsConversionFactors {
            get {
                // A new array is returned each time, so callers cannot alter this converter's
                // factors through it.
                return new double[] {this.dipToPixelsX, this.dipToPixelsY};
            }
        }
    }
}
