using System;
using System.Globalization;

namespace Valrefen.Core
{
    /// <summary> Extensions of the double value type. </summary>
    public static class NumericExtensions
    {
        #region Const value symbols

        /// <summary> Exactly zero symbol, letter O with stroke ('Ø'). </summary>
        public const string ExactlyZeroSymbol = "Ø";
        /// <summary> The text string for positive infinity. </summary>
        public const string PositiveInfinitySymbol = "+∞";
        /// <summary> The text string for negative infinity. </summary>
        public const string NegativeInfinitySymbol = "-∞";

        #endregion Const value symbols

        #region Bounding and comparison

        /// <summary>
        /// Compares the provided value to this value.  Determines whether they are almost equal.
        /// </summary>
        /// <param name="a"> The double being compared. </param>
        /// <param name="b"> The comparison double. </param>
        public static bool AlmostEquals(this double a, double b)
        {
            return ValrefenMath.DoubleComparer.AlmostEquals(a, b);
        }

        /// <summary>
        /// Compares the provided value to this value.  Determines whether they are almost equal.
        /// </summary>
        /// <param name="a"> The float being compared. </param>
        /// <param name="b"> The comparison float. </param>
        public static bool AlmostEquals(this float a, float b)
        {
            return ValrefenMath.SingleComparer.AlmostEquals(a, b);
        }

        /// <summary>
        /// Bounds the specified value to the range between maximum and
        /// minimum inclusively.
        /// </summary>
        /// <param name="value"> The value being bound. </param>
        /// <param name="min"> The minimum value. </param>
        /// <param name="max"> The maximum value. </param>
        public static double Bound(this double value, double min, double max)
        {
            // Max is applied first and Min second, so when min is greater than max the result is
            // always max. NaN passes through as NaN.
            return Math.Min(Math.Max(value, min), max);
        }

        /// <summary>
        /// Bounds the number to exist between the minimum and
        /// maximum numbers provided; this version offers finer
        /// control over what maximum and minimum actually mean.
        /// </summary>
        /// <param name="value"> The value being bound. </param>
        /// <param name="minimum"> The minimum value. </param>
        /// <param name="maximum"> The maximum value. </param>
        /// <param name="exclusiveMinimum">
        /// When true, minimum is really just outside the range,
        /// meaning the closest value inside the range is a small
        /// increment larger.
        /// </param>
        /// <param name="exclusiveMaximum">
        /// When true, maximum is really just outside the range,
        /// meaning the closest value inside the range is a small
        /// increment smaller.
        /// </param>
        public static double Bound(this double value, double minimum, double maximum, bool exclusiveMinimum, bool exclusiveMaximum)
        {
            return ValrefenMath.Bound(value, minimum, maximum, exclusiveMinimum, exclusiveMaximum);
        }

        /// <summary> Bounds the specified value to the range between maximum and minimum inclusively. </summary>
        /// <param name="value"> The value being bound. </param>
        /// <param name="min"> The minimum value. </param>
        /// <param name="max"> The maximum value. </param>
        public static int Bound(this int value, int min, int max)
        {
            // As with the double version, a min greater than max always yields max.
            return Math.Min(Math.Max(value, min), max);
        }

        /// <summary> Bounds the specified angle in degrees to 0 through 360. </summary>
        public static double BoundAngleDegrees(this double value) => value.BoundAngleDegrees(0, 360);

        /// <summary> Bounds the specified angle in degrees to within the specified range. </summary>
        public static double BoundAngleDegrees(this double value, double min, double max, double foldAngle = 360.0)
        {
            // Each loop steps by one fold until the value lies in range, so time grows with the
            // distance outside it. The value must be finite and foldAngle positive, or a loop
            // never ends: infinity plus 360 is still infinity. NaN fails both comparisons and is
            // returned as NaN.
            while (value < min)
                value += foldAngle;
            while (value > max)
                value -= foldAngle;
            return value;
        }

        /// <summary> Bounds the specified angle in radians to within the specified range. </summary>
        public static double BoundAngleRadians(this double value, double min, double max, double foldAngle = 2.0 * Math.PI)
        {
            // Same rule as the degree version: a finite value and a positive fold are needed for
            // the loops to end, and NaN passes straight through.
            while (value < min)
                value += foldAngle;
            while (value > max)
                value -= foldAngle;
            return value;
        }

        /// <summary> Bounds the specified latitude angle in degrees to -90..90 by reflecting off poles so angle continues to increase. </summary>
        public static double BoundLatitudeDegrees(this double value)
        {
            // The angle is wrapped into -180..180 first, so the reflection below only has to
            // handle a single overshoot past either pole.
            double result = BoundAngleDegrees(value, -180.0, 180.0);
            if (Math.Abs(result) > 90.0)
            {
                // Reflects off the pole so the angle keeps moving once past it. 100 becomes 80,
                // -100 becomes -80, and 180 becomes 0, with the sign of the wrapped value kept.
                result = (180.0 - Math.Abs(result)) * Math.Sign(result);
            }

            return result;
        }

        /// <summary> Bounds the specified longitude angle in degrees to -180 .. 180. </summary>
        public static double BoundLongitudeDegrees(this double value)
        {
            return BoundAngleDegrees(value, -180.0, 180.0);
        }

        /// <summary> Test if angle is within bounds taking angle folding where min &gt; max (eg 350 is within the range 270 to 90). </summary>
        public static bool AngleIsWithinRangeDegrees(this double value, double min, double max, double foldAngle = 360.0)
        {
            // A range that crosses the fold, where max is not above min, is unrolled by raising
            // max. Min 270 and max 90 become 270 to 450, so 350 is then inside. Equal min and max
            // become a full turn, so every angle matches.
            while (max <= min)
            {
                max += foldAngle;
            }

            // The value is wrapped into the unrolled range before comparing. An angle of 10
            // becomes 370 and so falls inside 270 to 450.
            value = value.BoundAngleDegrees(min, max, foldAngle);
            return value >= min && value <= max;
        }

        #endregion Bounding and comparison

        #region Inputting numeric data

        /// <summary>
        /// Gets the number of decimal places displayed by a double value (eg 1.1 has 1 decimal place).
        /// </summary>
        /// <param name="value">The value to test.</param>
        /// <returns>The number of decimal places in the value.</returns>
        public static int DecimalPlaces(this double value)
        {
            // The scale of a decimal sits in bits 16 to 23 of its fourth element, so this reads
            // how many digits follow the point once the double is converted: 1.1 gives 1, 2.25
            // gives 2. Convert.ToDecimal throws OverflowException for NaN, infinity or a magnitude
            // beyond the decimal range, so the value must be finite and within that range.
            return (decimal.GetBits(Convert.ToDecimal(value))[3] >> 16) & 0xff;
        }

        /// <summary>
        /// Round a number to a string.
        /// Shortcut for using DisplayPrecisionMode.Automatic and a precision of 2.
        /// See <seealso cref="ToNumericString(double, DisplayPrecisionMode, int)"></seealso>
        /// </summary>
        /// <param name="value">The number to round.</param>
        /// <returns>The given value as a string converted to the specified precision.</returns>
        public static string ToNumericString(this double value)
        {
            return value.ToNumericString(DisplayPrecisionMode.Automatic, 2);
        }

        /// <summary>
        /// Round a number to a string.
        /// <seealso cref="ToNumericString(double, DisplayPrecisionMode, int)"></seealso> 
        /// </summary>
        /// <param name="value">The number to round.</param>
        /// <param name="precision">
        /// For all modes, this is the maximum number of displayed decimal places. 
        /// If extraneous trailing zeroes are not removed by the selected mode, 
        /// then these will be displayed up to the number of decimal places.
        /// </param>
        /// <returns>The given value as a string converted to the specified precision.</returns>
        public static string ToNumericString(this double value, int precision)
        {
            return value.ToNumericString(DisplayPrecisionMode.Automatic, precision);
        }

        /// <summary>
        /// Rounds the value to a string that displays the given number of digits.
        /// Sample output values for FixedDecimals (input value 2.2, 1.22222 and 3333321.1):
        /// Prec, ToNumericString()
        /// 0,   "2"       "1"         "3333321"
        /// 1,   "2.2"     "1.2"       "3333321.1"
        /// 2,   "2.20"    "1.22"      "3333321.10"
        /// 3,   "2.200"   "1.222"     "3333321.100"
        /// 4,   "2.2000"  "1.2222"    "3333321.1000"
        /// </summary>
        /// <param name="value">The number to round.</param>
        /// <param name="mode">
        ///  How lead and tail zeroes are handled:
        ///  None - Numbers are displayed as they are.
        ///  FixedDecimals - Exactly the number of decimal places are shown (trailing zeroes are not hidden).
        ///  NaturalDecimals - All decimal places are shown with no trailing zeroes.
        ///  SignificantFigures - Display the specified number of significant figures and ignore the decimal place.
        ///  Automatic - Display the specified precision after accounting for leading zeroes to achieve the desired significant figures.
        /// </param>
        /// <param name="precision">
        /// For all modes, this is the maximum number of displayed decimal places. 
        /// If extraneous trailing zeroes are not removed by the selected mode, 
        /// then these will be displayed up to the number of decimal places.
        /// </param>
        /// <returns>The given value as a string converted to the specified precision.</returns>
        public static string ToNumericString(this double value, DisplayPrecisionMode mode, int precision)
        {
            if (mode == DisplayPrecisionMode.None)
            {
                // With None the text uses the current culture's full round-trip form and no
                // precision at all.
                return value.ToString(CultureInfo.CurrentCulture);
            }
            
            // Don't round infinites and NaNs into sane values.
            if (double.IsNaN(value))
            {
                return NumberFormatInfo.InvariantInfo.NaNSymbol; 
            }
            if (double.IsPositiveInfinity(value))
            {
                return PositiveInfinitySymbol;
            }
            if (double.IsNegativeInfinity(value))
            {
                return NegativeInfinitySymbol;
            }
            
            // Guard against zero with a specific symbol ('Ø').
            if (value.AlmostEquals(0.0)) 
            {
                return ExactlyZeroSymbol;
            }

            string converted;
            int decimalPlaces = Precision(value, mode, precision);

            switch (mode)
            {
                case DisplayPrecisionMode.Automatic:
                    // ToString with only a format uses the current culture, so the decimal
                    // separator follows it. The self-check expects "." and so assumes such a
                    // culture.
                    converted = value.ToString($"F{decimalPlaces}"); // Loses precision if not enough decimal places.
                    break;
                case DisplayPrecisionMode.SignificantFigures:
                    // The value is rounded to significant figures before formatting, so digits
                    // beyond them print as zeros: 1234 at 2 figures gives "1200", not "1234".
                    converted = ValrefenMath.RoundToSignificantFigures(value, precision).ToString($"F{decimalPlaces}"); // Explicit rounding bypasses ndp.
                    break;
                case DisplayPrecisionMode.FixedDecimals:
                    converted = value.ToString($"F{decimalPlaces}");
                    break;
                case DisplayPrecisionMode.NaturalDecimals:
                    // The '#' placeholders drop trailing zeros, so 1.20 with 2 places prints "1.2"
                    // and 3.0 prints "3".
                    converted = value.ToString($"0.{new string('#', decimalPlaces)}");
                    break;
                case DisplayPrecisionMode.None:
                default:
                    converted = value.ToString(CultureInfo.CurrentCulture);
                    break;
            }

            return converted;
        }

        /// <summary>
        /// Round a number according to the selected DisplayPrecisionMode. 
        /// See ToNumericString for what each DisplayPrecisionMode does.
        /// </summary>
        /// <param name="value">The number to round.</param>
        /// <param name="mode">The mode to use for precision.</param>
        /// <param name="precision">The precision value to use.</param>
        /// <returns>The given value rounded to the specified precision.</returns>
        public static double Round(this double value, DisplayPrecisionMode mode, int precision)
        {
            if (mode == DisplayPrecisionMode.None)
            {
                return value;
            }

            // NaN and the infinities are returned unchanged. Without this they would reach
            // Math.Log10 inside Precision.
            if (!value.IsFiniteNumber())
            {
                return value;
            }

            precision = Math.Min(Precision(value, mode, precision), 15);
            // Math.Round only accepts 0 to 15 digits and throws ArgumentOutOfRangeException
            // outside that, so the precision derived here must stay at 15 or below. Midpoints
            // round away from zero, so 2.5 at 0 places gives 3 rather than the banker's 2.
            return Math.Round(value, precision, MidpointRounding.AwayFromZero);
        }

        /// <summary>
        /// Gets the number of decimal places for precision which would round "value" 
        /// to have the given number of significant figures.
        /// </summary>
        /// <param name="value">The number to get decimal places of.</param>
        /// <param name="mode">SignificantFigures or Automatic.</param>
        /// <param name="precision">The maximum decimal places to return.</param>
        /// <returns>The number of decimal places which match the limits required.</returns>
        #pragma warning disable format
        private static int Precision(this double value, DisplayPrecisionMode mode, int precision)
        {
            // A negative precision is treated as zero, so every mode below can rely on a count of
            // zero or more. There is no upper clamp.
            precision = Math.Max(precision, 0); // negative ndp is not allowed.

            switch (mode)
            {
                case DisplayPrecisionMode.Automatic:
                    // Automatic takes the smaller of the requested decimals and the decimals that
                    // would give that many significant figures. For 1.234 at precision 2 the
                    // significant-figure answer is 1, so "1.2" is shown. For 0.001234 at precision
                    // 2 it is 4, so the cap of 2 wins and "0.00" is shown.
                    return Math.Min(precision, value.Precision(DisplayPrecisionMode.SignificantFigures, precision));

                case DisplayPrecisionMode.SignificantFigures:
                    double iOverflow = ValrefenMath.RoundToSignificantFigures(value, precision);
                    // Despite its name this counts the integer digits of the rounded value,
                    // floor(log10|x|) + 1. That is negative for values below 0.1, which adds
                    // decimal places. With 0.01234 at 2 figures the value rounds to 0.012, log10
                    // is about -1.92, the floor is -2, so the count is -1 and 2 - (-1) gives 3
                    // decimals, "0.012". A rounded zero is forced to 0 because Log10(0) is
                    // negative infinity.
                    double leadingZeroes = iOverflow == 0 ? 0.0 : Math.Floor(Math.Log10(Math.Abs(iOverflow))) + 1;
                    // Clamped at zero because large values need no decimals: 1234 at 2 figures
                    // rounds to 1200 with 4 integer digits, and 2 - 4 would be -2, which the "F"
                    // format cannot take.
                    return (int)Math.Max(precision - leadingZeroes, 0);

                case DisplayPrecisionMode.None:
                default:
                    return precision;
            }
        }
        #pragma warning restore format
        
        /// <summary>
        /// Convert a string to a double value.
        /// The following are special exceptions:
        /// Empty text and the zero symbol return zero.
        /// The infinity symbols return the matching infinity.
        /// NaN returns Double.NaN.
        /// Text that cannot be parsed returns zero.
        /// </summary>
        /// <param name="text">The text to convert.</param>
        /// <returns>The value.</returns>
        public static double ToDouble(this string text)
        {
            // The first attempt uses the current culture with the default float and thousands
            // styles, so ordinary numbers parse here. Null or empty text fails here and is caught
            // just below.
            if (double.TryParse(text, out double value))
            {
                return value;
            }
            
            if (string.IsNullOrEmpty(text))
            {
                return 0.0; // Nothing should be considered as zero but nothing isn't a number so...
            }
            
            // These strings mirror what ToNumericString emits, so its output parses back to the
            // same special value.
            if (text == ExactlyZeroSymbol)
            {
                return 0.0; // Special case, letter O with stroke
            }
            
            if (text == PositiveInfinitySymbol)
            {
                return double.PositiveInfinity; // Special case, infinity symbol
            }
            
            if (text == NegativeInfinitySymbol)
            {
                return double.NegativeInfinity; // Special case
            }
            
            if (text == NumberFormatInfo.InvariantInfo.NaNSymbol)
            {
                return double.NaN; // Special case
            }

            // Using NumberStyles.Any because of exponential formats and weird white spaces.
            if (!double.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, out value)) 
            {
                // Unparseable text gives 0.0, the same result as "0", so callers cannot tell a
                // failed parse from a real zero.
                return 0.0;
            }

            return value;
        }

        #region Unit tests

        /// <summary>
        /// Checks the rounding and conversion functions work as intended.
        /// </summary>
        /// <returns>True for success.</returns>
        public static bool ToNumericStringTest()
        {
            // Each case returns false at the first mismatch, so a false result does not say which
            // case failed. Every expected string assumes a culture whose decimal separator is ".".
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.FixedDecimals, 0) != "1234")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.FixedDecimals, 1) != "1234.0")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.FixedDecimals, 2) != "1234.00")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.FixedDecimals, 3) != "1234.000")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.FixedDecimals, 4) != "1234.0000")
            {
                return false;
            }
            // Zero significant figures is expected to show "0" whatever the magnitude, relying on
            // how RoundToSignificantFigures treats a precision of 0.
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 1) != "1000")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 2) != "1200")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 3) != "1230")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 4) != "1234")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 0) != "1234")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 1) != "1234")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 2) != "1234")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 3) != "1234")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 4) != "1234")
            {
                return false;
            }
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.SignificantFigures, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.SignificantFigures, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 1) != "0.00001")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 1) != "0.0001")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 1) != "0.001")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 1) != "0.01")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 1) != "0.1")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 1) != "1")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.SignificantFigures, 1) != "10")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.SignificantFigures, 1) != "100")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 1) != "1000")
            {
                return false;
            }
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 2) != "0.000012")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 2) != "0.00012")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 2) != "0.0012")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 2) != "0.012")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 2) != "0.12")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 2) != "1.2")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.SignificantFigures, 2) != "12")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.SignificantFigures, 2) != "120")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 2) != "1200")
            {
                return false;
            }
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 3) != "0.0000123")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 3) != "0.000123")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 3) != "0.00123")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 3) != "0.0123")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 3) != "0.123")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 3) != "1.23")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.SignificantFigures, 3) != "12.3")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.SignificantFigures, 3) != "123")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 3) != "1230")
            {
                return false;
            }
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 4) != "0.00001234")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 4) != "0.0001234")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 4) != "0.001234")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 4) != "0.01234")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 4) != "0.1234")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 4) != "1.234")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.SignificantFigures, 4) != "12.34")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.SignificantFigures, 4) != "123.4")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 4) != "1234")
            {
                return false;
            }
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 5) != "0.000012340")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 5) != "0.00012340")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 5) != "0.0012340")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 5) != "0.012340")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 5) != "0.12340")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 5) != "1.2340")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.SignificantFigures, 5) != "12.340")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.SignificantFigures, 5) != "123.40")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.SignificantFigures, 5) != "1234.0")
            {
                return false;
            }
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.Automatic, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.Automatic, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.Automatic, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.Automatic, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.Automatic, 0) != "0")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.Automatic, 0) != "1")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.Automatic, 0) != "12")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.Automatic, 0) != "123")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 0) != "1234")
            {
                return false;
            }
            // Automatic at precision 1 caps the decimals at 1, so small values collapse to "0.0"
            // even though the significant-figure rule alone would need more places.
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.Automatic, 1) != "0.0")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.Automatic, 1) != "0.0")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.Automatic, 1) != "0.0")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.Automatic, 1) != "0.0")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.Automatic, 1) != "0.1")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.Automatic, 1) != "1")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.Automatic, 1) != "12")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.Automatic, 1) != "123")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 1) != "1234")
            {
                return false;
            }
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.Automatic, 2) != "0.00")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.Automatic, 2) != "0.00")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.Automatic, 2) != "0.00")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.Automatic, 2) != "0.01")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.Automatic, 2) != "0.12")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.Automatic, 2) != "1.2")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.Automatic, 2) != "12")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.Automatic, 2) != "123")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 2) != "1234")
            {
                return false;
            }
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.Automatic, 3) != "0.000")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.Automatic, 3) != "0.000")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.Automatic, 3) != "0.001")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.Automatic, 3) != "0.012")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.Automatic, 3) != "0.123")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.Automatic, 3) != "1.23")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.Automatic, 3) != "12.3")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.Automatic, 3) != "123")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 3) != "1234")
            {
                return false;
            }
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.Automatic, 4) != "0.0000")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.Automatic, 4) != "0.0001")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.Automatic, 4) != "0.0012")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.Automatic, 4) != "0.0123")
            {
                return false;
            }
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.Automatic, 4) != "0.1234")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.Automatic, 4) != "1.234")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.Automatic, 4) != "12.34")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.Automatic, 4) != "123.4")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 4) != "1234")
            {
                return false;
            }
            // At precision 5, 0.00001234 would need 8 decimals for 5 figures, but the cap of 5
            // leaves "0.00001".
            if (ToNumericString("0.00001234".ToDouble(), DisplayPrecisionMode.Automatic, 5) != "0.00001")
            {
                return false;
            }
            if (ToNumericString("0.0001234".ToDouble(), DisplayPrecisionMode.Automatic, 5) != "0.00012")
            {
                return false;
            }
            if (ToNumericString("0.001234".ToDouble(), DisplayPrecisionMode.Automatic, 5) != "0.00123")
            {
                return false;
            }
            if (ToNumericString("0.01234".ToDouble(), DisplayPrecisionMode.Automatic, 5) != "0.01234")
            {
                return false;
            }
            // Here the significant-figure rule allows 5 decimals, so "F5" pads with a trailing
            // zero, because Automatic does not trim zeros.
            if (ToNumericString("0.1234".ToDouble(), DisplayPrecisionMode.Automatic, 5) != "0.12340")
            {
                return false;
            }
            if (ToNumericString("1.234".ToDouble(), DisplayPrecisionMode.Automatic, 5) != "1.2340")
            {
                return false;
            }
            if (ToNumericString("12.34".ToDouble(), DisplayPrecisionMode.Automatic, 5) != "12.340")
            {
                return false;
            }
            if (ToNumericString("123.4".ToDouble(), DisplayPrecisionMode.Automatic, 5) != "123.40")
            {
                return false;
            }
            if (ToNumericString("1234".ToDouble(), DisplayPrecisionMode.Automatic, 5) != "1234.0")
            {
                return false;
            }

            return true;
        }

        #endregion Unit tests
        
        #endregion Inputting numeric data
        
        #region Invariant

        /// <summary>
        /// Returns zero if the value is NaN or infinity, or this double otherwise.
        /// </summary>
        /// <param name="value"></param>
        public static double FiniteNumber(this double value)
        {
            // NaN and both infinities collapse to 0, so the result can go safely into arithmetic,
            // at the cost of losing the fact that the input was not finite.
            if (!value.IsFiniteNumber())
                return 0;
            return value;
        }

        /// <summary>
        /// Determines whether the specified double is neither NaN nor infinity.
        /// </summary>
        /// <param name="value">number</param>
        /// <returns>True if the value IsFiniteNumber</returns>
        public static bool IsFiniteNumber(this double value)
        {
            return !double.IsNaN(value) && !double.IsInfinity(value);
        }

        #endregion Invariant

        #region Culture invariant conversion

        /// <summary> Converts the double value to a culture invariant string. </summary>
        public static string ToInvariantString(this double value, string format = null)
        {
            // The invariant culture keeps "." as the decimal separator whatever the machine
            // settings, so the text reads back the same anywhere.
            return value.ToString(format, CultureInfo.InvariantCulture);
        }

        /// <summary> Converts the integer value to a culture invariant string. </summary>
        public static string ToInvariantString(this int value, string format = null)
        {
            return value.ToString(format, CultureInfo.InvariantCulture);
        }

        #endregion Culture invariant conversion

        #region Byte strings

        /// <summary>
        /// Converts a number of bytes into an apparent memory size.
        /// Thus, 512 gets symbolised as 512 B and 2048 as 2 KB;
        /// values below one byte are returned without a suffix.
        /// </summary>
        public static string ToByteString(this double value)
        {
            // Using the binary multiples of 1024.
            // See https://en.wikipedia.org/wiki/Prefixes_for_binary_multiples
            // See https://physics.nist.gov/cuu/Units/prefixes.html
            string[] suffixes = new[] { " B", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB" };
            // Math.Sign throws ArithmeticException for NaN, so a NaN value ends here with an
            // exception. The sign is kept apart so the unit choice below works on the magnitude.
            int signValue = Math.Sign(value);
            value = Math.Abs(value);

            // Searching from the largest unit down picks the first power of 1024 that the value
            // reaches. 2048 reaches 1024^1 and gives 2, shown as "2 KB". Any value of 1 or more
            // stops at i = 0, since 1024^0 is 1. Positive infinity reaches YB and prints through
            // the infinity symbol.
            for (int i = suffixes.Length - 1; i >= 0; i--)
            {
                if (value >= Math.Pow(1024, i))
                {
                    // The scaled value goes through ToNumericString, which applies Automatic at
                    // precision 2: 1536 bytes becomes 1.5 and 1,100,000 bytes becomes 1.05, shown
                    // as "1" because the significant-figure limit applies.
                    return (signValue * (value / Math.Pow(1024, i))).ToNumericString() + " " + suffixes[i];
                }
            }

            // Only magnitudes below one byte get here, including 0, such as 0.5 or -0.25. The sign
            // is restored and the value is printed unscaled with no suffix.
            value *= signValue;
            return value.ToString(CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Converts a double with units into an apparent memory size.
        /// The value is first scaled from the given unit to bytes, so with
        /// kilobytes as starting multiple, .5 becomes 512 B and 512 becomes 512 KB.
        /// Units that are not memory sizes are treated as bytes.
        /// </summary>
        public static string ToByteString(this double value, Units valueType)
        {
            // Each unit is scaled by the matching power of 1024 to reach bytes. For example, 0.5
            // kilobytes becomes 512 bytes. Any unit not listed is left as if it were already
            // bytes.
            switch (valueType)
            {
                case Units.Kilobytes:
                    value *= 1024;
                    break;
                case Units.Megabytes:
                    value *= Math.Pow(1024, 2);
                    break;
                case Units.Gigabytes:
                    value *= Math.Pow(1024, 3);
                    break;
                case Units.Terabytes:
                    value *= Math.Pow(1024, 4);
                    break;
                case Units.Petabytes:
                    value *= Math.Pow(1024, 5);
                    break;
                case Units.Exabytes:
                    value *= Math.Pow(1024, 6);
                    break;
                case Units.Zettabytes:
                    value *= Math.Pow(1024, 7);
                    break;
                case Units.Yottabytes:
                    value *= Math.Pow(1024, 8);
                    break;
            }

            return value.ToByteString();
        }

        /// <summary>
        /// Converts an integer number of bytes into an apparent memory size.
        /// Thus, 512 gets symbolised as 512 B and 2048 as 2 KB.
        /// </summary>
        public static string ToByteString(this int value)
        {
            return Convert.ToDouble(value).ToByteString();
        }

        /// <summary>
        /// Converts an integer with units into an apparent memory size.
        /// The value is first scaled from the given unit to bytes, so with
        /// kilobytes as starting multiple, 512 becomes 512 KB.
        /// </summary>
        public static string ToByteString(this int value, Units valueType)
        {
            return Convert.ToDouble(value).ToByteString(valueType);
        }

        #endregion Byte strings

        #region Helper Functions

        /// <summary>
        /// A negative search result (eg from a binary search) holds the
        /// bitwise complement of the insertion index.
        /// This converts such a value back to the insertion index;
        /// non-negative values are returned unchanged.
        /// </summary>
        /// <param name="value">The value to convert.</param>
        /// <returns>The positive or unchanged value.</returns>
        public static int ToInsertionIndex(this int value)
        {
            // A negative result is the bitwise complement of the insertion point, so ~(-3) gives 2
            // and ~(-1) gives 0. int.MinValue maps to int.MaxValue.
            if (value < 0)
                return (~value);
            return value;
        }

        #endregion Helper Functions
    }
}
