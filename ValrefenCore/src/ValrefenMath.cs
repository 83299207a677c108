namespace Valrefen.Core
{
    using System;
    using System.Collections.Generic;
    using System.Collections.Immutable;
    using System.Linq;
    using NCalc;

    /// <summary>
    /// General mathematical algorithms that are useful in VALREFEN.
    /// </summary>
    public static class ValrefenMath
    {
        /// <summary>
        /// Default DoubleComparer with setting of 1e-6f.
        /// </summary>
        public static ValueComparerDoublePrecision DoubleComparer { get; set; } = new ValueComparerDoublePrecision();

        public static ValueComparerSinglePrecision SingleComparer { get; set; } = new ValueComparerSinglePrecision();

        #region Math

        /// <summary>
        /// Calculates a relative difference between two values.
        /// </summary>
        public static double RelativeDifference(double a, double b)
        {
            // The divisor is the larger value, not the larger magnitude. Equal zeros give NaN.
            return Math.Abs((a - b) / Math.Max(a, b));
        }

        /// <summary>
        /// Returns a bounded value.
        /// </summary>
        public static double Bound(double value, double minimum, double maximum, bool exclusiveMinimum, bool exclusiveMaximum)
        {
            // With exclusive bounds, the result stays one tolerance (default 1e-6) inside them.
            return Math.Min(
                Math.Max(value, exclusiveMinimum ? minimum + ValrefenMath.DoubleComparer.AbsoluteAllowableError : minimum),
                exclusiveMaximum ? maximum - ValrefenMath.DoubleComparer.AbsoluteAllowableError : maximum);
        }

        #endregion

        #region Angle

        /// <summary>
        /// Given 4 angles in degrees, returns true if the range of the ranges overlap.
        /// </summary>
        public static bool AngleRangesOverlap(double minimumA, double maximumA, double minimumB, double maximumB, double foldAngle = 360f)
        {
            // put into range that always increases
            while (maximumA <= minimumA)
            {
                maximumA += foldAngle;
            }
            // put into range that always increases
            while (maximumB <= minimumB)
            {
                maximumB += foldAngle;
            }

            // check for overlap in many cases

            // within
            if (minimumA > minimumB && minimumA < maximumB)
            {
                return true;
            }
            if (maximumA > minimumB && maximumA < maximumB)
            {
                return true;
            }
            // across
            if (minimumB > minimumA && minimumB < maximumA)
            {
                return true;
            }
            if (maximumB > minimumA && maximumB < maximumA)
            {
                return true;
            }

            // shift B by whole folds so that its minimum lies in [minimumA, minimumA + foldAngle)
            var shift = Math.Floor((minimumB - minimumA) / foldAngle) * foldAngle;
            minimumB -= shift;
            maximumB -= shift;
            if (minimumB < maximumA || maximumB - foldAngle > minimumA)
            {
                return true;
            }

            return false;
        }

        #endregion

        #region Rounding

        // Note that value 0.0f of significantFigures always returns 0.f

        public static double RoundToSignificantFigures(double value, int significantFigures)
        {
            // Zero figures, or values within tolerance of zero, give 0.
            if (significantFigures == 0 || value.AlmostEquals(0d))
            {
                return 0;
            }

            // Determine the magnitude that the sig-fig rounded value could possibly have
            var newMagnitude = Math.Pow(10, Math.Floor(Math.Log10(Math.Abs(value))) + 1);

            // Where's the point that value shuld the sig-fig rounding in the newMagnitude space?  Round and multiply by newMagnitude to get actual magnitude
            return newMagnitude * Math.Round(value / newMagnitude, significantFigures, MidpointRounding.AwayFromZero);
        }

        /// <summary>
        /// Returns a value rounded to the nearest multiple.
        /// </summary>
        public static double RoundNearest(double value, double multiple)
        {
            if (multiple == 0.0f)
            {
                return value;
            }
            return Math.Round(value / multiple, 0, MidpointRounding.AwayFromZero) * multiple;
        }

        /// <summary>
        /// orderedValues must be sorted ascending and non-empty. On a tie, the lower neighbour
        /// wins.
        /// </summary>
        public static double RoundNearest(double value, ImmutableArray<double> orderedValues)
        {
            var index = orderedValues.BinarySearch(value);

            if (index >= 0)
            {
                return orderedValues[index];
            }

            // The complement gives the index of the first element larger than value.
            index = ~index;

            if (index <= 0)
            {
                return orderedValues.First();
            }

            if (index >= orderedValues.Length)
            {
                return orderedValues.Last();
            }

            var difference2 = Math.Abs(value - orderedValues[index]);
            var difference1 = Math.Abs(value - orderedValues[index-1]);

            if (difference1 <= difference2)
            {
                return orderedValues[index-1];
            }

            return orderedValues[index];
        }

        /// <summary>
        /// Returns the next highest multiple half the magnitude of the passed value.
        /// </summary>
        public static double CeilingHalfMagnitude2(double x)
        {
            var floorMagnitude = FloorMagnitude(x);

            // Get the half magnitude value from the floor magnitude
            var multiple = (x > floorMagnitude * 5 ? floorMagnitude * 5 : floorMagnitude) / 10.0;

            return Math.Max(1d, CeilingNearest(x, multiple));
        }

        /// <summary>
        /// Returns the next highest multiple half the magnitude of the passed value.
        /// </summary>
        public static double CeilingHalfMagnitude(double x)
        {
            var multiple = CeilingMagnitude(x);
            // For example, x = 30: the ceiling magnitude is 100, and 30 ≤ 50, so the result is 50.
            return (x <= (multiple / 2.0) ? (multiple / 2.0) : multiple);
        }

        /// <summary>
        /// Returns the next lowest multiple half the magnitude of the passed value.
        /// </summary>
        public static double FloorHalfMagnitude(double x)
        {
            var multiple = FloorMagnitude(x);
            return (x > (multiple * 5) ? (multiple * 5) : multiple);
        }

        /// <summary>
        /// Returns the next highest multiple 10 of the magnitude of the passed value.
        /// </summary>
        public static double CeilingMagnitude(double x)
        {
            // Log10 of a negative value is NaN, so only positive inputs give meaningful results.
            return (x != 0.0d ? Math.Pow(10, Math.Ceiling(Math.Log10(x))) : 0.0d);
        }

        /// <summary>
        /// Returns the next lowest multiple 10 of the magnitude of the passed value.
        /// </summary>
        public static double FloorMagnitude(this double x)
        {
            return (x != 0.0d ? Math.Pow(10, Math.Floor(Math.Log10(x))) : 0.0d);
        }

        /// <summary>
        /// Returns the smallest multiple that is not less than the passed value.
        /// </summary>
        public static double CeilingNearest(this double value, double multiple)
        {
            return multiple != 0.0d ? Math.Ceiling(value / multiple) * multiple : 0.0d;
        }

        /// <summary>
        /// Returns the largest multiple that is not greater than the passed value.
        /// </summary>
        public static double FloorNearest(double value, double multiple)
        {
            return multiple != 0.0d ? Math.Floor(value / multiple) * multiple : 0.0d;
        }

        /// <summary>
        /// orderedValues must be sorted ascending and non-empty. Values above the last element
        /// clamp to it, not upward.
        /// </summary>
        public static double CeilingNearest(double value, ImmutableArray<double> orderedValues)
        {
            var index = orderedValues.BinarySearch(value);

            if (index >= 0)
            {
                return orderedValues[index];
            }

            index = ~index;

            if (index <= 0)
            {
                return orderedValues.First();
            }
            if (index >= orderedValues.Length)
            {
                return orderedValues.Last();
            }

            return orderedValues[index];
        }

        /// <summary>
        /// Values below the first element clamp to it, so the result can exceed value.
        /// </summary>
        public static double FloorNearest(double value, ImmutableArray<double> orderedValues)
        {
            var index = orderedValues.BinarySearch(value);

            if (index >= 0)
            {
                return orderedValues[index];
            }

            index = ~index;

            if (index <= 0)
            {
                return orderedValues.First();
            }

            if (index >= orderedValues.Length)
            {
                return orderedValues.Last();
            }

            return orderedValues[index-1];
        }

        /// <summary>
        /// Returns a euro-type multiple floor of the value.
        /// </summary>
        public static double FloorNearestEuro(double value)
        {
            // For example, 370 has magnitude 2 and a leading digit of 3, which falls in 2..5, so
            // the result is 200.
            double magnitude = Math.Floor(Math.Log10(Math.Abs(value)));

            double substituteMagnitude = Math.Floor(value / Math.Pow(10, magnitude));

            if (substituteMagnitude >= 0 && substituteMagnitude < 1)
            {
                substituteMagnitude = 0;
            }
            else if (substituteMagnitude >= 1 && substituteMagnitude < 2)
            {
                substituteMagnitude = 1;
            }
            else if (substituteMagnitude >= 2 && substituteMagnitude < 5)
            {
                substituteMagnitude = 2;
            }
            else if (substituteMagnitude >= 5 && substituteMagnitude < 10)
            {
                substituteMagnitude = 5;
            }

            return substituteMagnitude * Math.Pow(10, magnitude);
        }

        /// <summary>
        /// Returns a euro-type multiple ceiling of the value.
        /// </summary>
        public static double CeilingNearestEuro(this double value)
        {
            // Steps 1, 2, 5, 10 of the decade, strictly above value. For example, 200 gives 500,
            // not 200.
            double mantissa = FloorMagnitude(value);

            double result = 1.0 * mantissa;
            if (result - value > 0)
            {
                return result;
            }
            result = 2.0 * mantissa;
            if (result - value > 0)
            {
                return result;
            }
            result = 5.0 * mantissa;
            if (result - value > 0)
            {
                return result;
            }
            result = 10.0 * mantissa;

            return result;
        }

        #endregion

        #region Interpolation

        /// <summary>
        /// Returns the fraction of position between the two ends: 0 at the first end, 1 at the second.
        /// </summary>
        public static double InterpolateLinear(double position, double position1, double position2)
        {
            if (position == position1)
            {
                return 0;
            }
            if (position == position2)
            {
                return 1;
            }
            return (position - position1) / (position2 - position1);
        }

        /// <summary>
        /// Equal positions divide by zero and give an infinite or NaN result.
        /// </summary>
        public static double InterpolateLinear(double position, double position1, double position2, double value1, double value2)
        {
            return value1 + (position - position1) * ((value2 - value1) / (position2 - position1));
        }

        public static double InterpolateBilinear(double x, double y, double x1, double y1,
                                  double x2, double y2, double value11, double value21, double value12, double value22)
        {
            // Standard bilinear weights. A cell of zero width or height divides by zero.
            return
            (
                value11 * (x2 - x) * (y2 - y) +
                value21 * (x - x1) * (y2 - y) +
                value12 * (x2 - x) * (y - y1) +
                value22 * (x - x1) * (y - y1)

            ) / ((x2 - x1) * (y2 - y1));
        }

        /// <summary>
        /// Uses only X and Y. Points outside the triangle extrapolate, and collinear points divide
        /// by zero.
        /// </summary>
        public static double InterpolateBarycentric(Vector3 position, Vector3 position1, Vector3 position2, Vector3 position3, double value1, double value2, double value3)
        {
            var denominator = (position2.Y - position3.Y) * (position1.X - position3.X) + (position3.X - position2.X) * (position1.Y - position3.Y);
            var numerator1 = (position2.Y - position3.Y) * (position.X - position3.X) + (position3.X - position2.X) * (position.Y - position3.Y);
            var numerator2 = (position3.Y - position1.Y) * (position.X - position3.X) + (position1.X - position3.X) * (position.Y - position3.Y);

            var c1 = numerator1 / denominator;
            var c2 = numerator2 / denominator;
            var c3 = 1 - (c1 + c2);

            return value1 * c1 + value2 * c2 + value3 * c3;
        }

        public static double InterpolateDistanceWeighted(Vector3 position, IEnumerable<Vector3> positions, IEnumerable<double> values)
        {
            double numerator = 0.0;
            double denominator = 0.0;

            // Zip stops at the shorter sequence.
            foreach (var t in positions.Zip(values, (a, b) => new Tuple<Vector3, double>(a, b)))
            {
                LineSegment3 segment = new LineSegment3(position, t.Item1);
                // A position equal to a sample gives an infinite weight and a NaN result. No
                // samples give 0/0.
                var weight = 1.0 / segment.Length;
                numerator += t.Item2 * weight;
                denominator += weight;
            }

            return numerator / denominator;
        }

        #endregion

        public static double EvaluateExpression(string expression, Dictionary<string, double> parameters, double defaultValue)
        {
            if (!TryEvaluateExpression(expression, parameters, out var result))
            {
                return defaultValue;
            }
            return result;
        }

        public static bool TryEvaluateExpression(string expression, Dictionary<string, double> parameters, out double returnValue)
        {
            returnValue = default;

            // Remove the leading = because some applications encode formulas with leading == to escape them
            expression = expression?.RemoveLeft("=");

            if (string.IsNullOrEmpty(expression))
            {
                return false;
            }

            // IgnoreCaseAtBuiltInFunctions makes function names match regardless of case.
            Expression e = new Expression(expression, ExpressionOptions.IgnoreCaseAtBuiltInFunctions | ExpressionOptions.RoundAwayFromZero);

            if (parameters != null)
            {
                foreach (var t in parameters)
                {
                    e.Parameters[t.Key] = t.Value;
                }
            }

            // Any parse or evaluation failure, including unknown parameters, is reported as false
            // instead of thrown.
            try
            {
                returnValue = Convert.ToDouble(e.Evaluate());
                return true;
            }
            catch
            {
                return false;
            }
        }
    }

    /// <summary>
    /// IComparer for floating point values (doubles) that determines equality to within a specific precision.
    /// </summary>
    public class ValueComparerDoublePrecision : IComparer<double>
    {
        public ValueComparerDoublePrecision()
            : this(6)
        {
        }

        public ValueComparerDoublePrecision(int precision)
            : this(precision, Math.Pow(10, -precision), Math.Pow(10, -precision))
        {
        }

        public ValueComparerDoublePrecision(int precision, double absoluteAllowableError, double relativeAllowableError)
        {
            this.Precision = precision;
            this.AbsoluteAllowableError = absoluteAllowableError;
            this.RelativeAllowableError = relativeAllowableError;
        }

        public int Precision { get; }

        public double AbsoluteAllowableError { get; }

        public double RelativeAllowableError { get; }

        public int Compare(double a, double b)
        {
            var difference = a - b;
            // Values at least the tolerance apart are never equal. Close values with either one
            // below the tolerance are equal, including any negative pair.
            if (Math.Abs(difference) < this.AbsoluteAllowableError)
            {
                // consider small values exactly zero for simplicity
                if (a < this.AbsoluteAllowableError || b < this.AbsoluteAllowableError)
                {
                    return 0;
                }
                // if relative error is small, consider the values equal
                else if (Math.Abs(difference / Math.Max(a, b)) < this.RelativeAllowableError)
                {
                    return 0;
                }
                return Math.Sign(difference);
            }
            else
            {
                return Math.Sign(difference);
            }
        }

        public bool AlmostEquals(double a, double b)
        {
            return Compare(a, b) == 0;
        }
    }

    /// <summary>
    /// IComparer for floating point values (singles/floats) that determines equality to within a specific precision.
    /// </summary>
    public class ValueComparerSinglePrecision : IComparer<float>
    {
        public ValueComparerSinglePrecision()
            : this(6)
        {
        }

        /// <summary>
        /// Single precision has about 7 significant digits, so the default 1e-6 tolerance is near
        /// its resolution for values around 1.
        /// </summary>
        public ValueComparerSinglePrecision(int precision)
            : this(precision, (float)Math.Pow(10, -precision), (float)Math.Pow(10, -precision))
        {
        }

        public ValueComparerSinglePrecision(int precision, float absoluteAllowableError, float relativeAllowableError)
        {
            this.Precision = precision;
            this.AbsoluteAllowableError = absoluteAllowableError;
            this.RelativeAllowableError = relativeAllowableError;
        }

        public int Precision { get; }

        public float AbsoluteAllowableError { get; }

        public float RelativeAllowableError { get; }

        public int Compare(float a, float b)
        {
            var difference = a - b;
            if (Math.Abs(difference) < this.AbsoluteAllowableError)
            {
                // consider small values exactly zero for simplicity
                if (a < this.AbsoluteAllowableError || b < this.AbsoluteAllowableError)
                {
                    return 0;
                }
                // if relative error is small, consider the values equal
                else if (Math.Abs(difference / Math.Max(a, b)) < this.RelativeAllowableError)
                {
                    return 0;
                }
                return Math.Sign(difference);
            }
            else
            {
                return Math.Sign(difference);
            }
        }

        public bool AlmostEquals(float a, float b)
        {
            return Compare(a, b) == 0;
        }
    }
}
