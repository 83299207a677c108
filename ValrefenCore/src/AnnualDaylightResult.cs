/*
 * Immutable record of one annual daylight value: the sample, the point position and the computed
 * value, all set only through the three-argument constructor.
 */
using System.ComponentModel;

namespace Valrefen.Core
{
    [ImmutableObject(true)]
    public class AnnualDaylightResult
    {
        /// <summary>
        /// Leaves all three properties at their defaults.
        /// </summary>
        public AnnualDaylightResult()
        { 
        }

        public AnnualDaylightResult(DaylightSample sample, Vector3 position, double value)
        {
            this.Sample = sample;
            this.Position = position;
            this.Value = value;
        }

        public DaylightSample Sample { get; }
        public Vector3 Position { get; }
        public double Value { get; }

        public override string ToString()
        {
            // Formats Sample.Value with a month, day and 24-hour time pattern, such as "Mar 21,
            // 12:00".
            return $"{Sample.Value:MMM dd, HH:mm}, {Position}, {Value.ToNumericString()}";
        }
    }
}
