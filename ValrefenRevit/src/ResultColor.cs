using System;

namespace Valrefen.Revit
{
    /// <summary>
    /// Represents an RGB color for spatial field visualization.
    /// </summary>
    public class ResultColor
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ResultColor"/> class with the specified RGB values.
        /// </summary>
        /// <param name="r">Red component (0-255).</param>
        /// <param name="g">Green component (0-255).</param>
        /// <param name="b">Blue component (0-255).</param>
        public ResultColor(int r, int g, int b)
        {
            // Out-of-range components are clamped to 0..255 instead of being rejected.
            R = Clamp(r);
            G = Clamp(g);
            B = Clamp(b);
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        public ResultColor(ResultColor other)
        {
            R = other.R;
            G = other.G;
            B = other.B;
        }

        /// <summary>
        /// Clamps a value to the range [0, 255].
        /// </summary>
        private static int Clamp(int value)
        {
            if (value < 0) return 0;
            if (value > 255) return 255;
            return value;
        }


        /// <summary>
        /// Linearly interpolates between two colors.
        /// </summary>
        /// <param name="c1">Start color.</param>
        /// <param name="c2">End color.</param>
        /// <param name="t">Interpolation factor (0.0 to 1.0).</param>
        /// <returns>Interpolated color.</returns>
        public static ResultColor Lerp(ResultColor c1, ResultColor c2, double t)
        {
            int r = (int)Math.Round(Math.Round((c1.R + (((c2.R - c1.R) * t)))));
            int g = (int)Math.Round(Math.Round((c1.G + (((c2.G - c1.G) * t)))));
            int b2 = (int)Math.Round(Math.Round((c1.B + (((c2.B - c1.B) * t)))));
            return new ResultColor(r, g, b2);
        }

        /// <summary>
        /// Red component (0-255).
        /// </summary>
        public int R { get; set; }

        /// <summary>
        /// Green component (0-255).
        /// </summary>
        public int G { get; set; }

        /// <summary>
        /// Blue component (0-255).
        /// </summary>
        public int B { get; set; }
    }
}
