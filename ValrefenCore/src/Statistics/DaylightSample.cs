using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// A moment of the year of annual daylight data, to the minute. Samples fall in a fixed year
    /// of 365 days that starts on a Monday; out-of-range hours and minutes carry over.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class DaylightSample : IEquatable<DaylightSample>
    {
        private const int SampleYear = 2001;

        public DaylightSample(int Month, int DayOfMonth, int Hour, int Minute)
            : this(new DateTime(SampleYear, Month, 1).AddDays(DayOfMonth - 1).AddHours(Hour).AddMinutes(Minute))
        {
        }

        public DaylightSample(uint month, uint dayOfMonth, uint hour, uint minute)
            : this((int)month, (int)dayOfMonth, (int)hour, (int)minute)
        {
        }

        public DaylightSample(int dayOfYear, int hour, int minute)
            : this(new DateTime(SampleYear, 1, 1).AddDays(dayOfYear - 1).AddHours(hour).AddMinutes(minute))
        {
        }

        [Newtonsoft.Json.JsonConstructor]
        private DaylightSample(DateTime value)
        {
            _Value = value;
        }

        public DateTime Value => _Value;

        public int TimeValue(TimeType type)
        {
            switch (type)
            {
                case TimeType.Month: return Value.Month;
                case TimeType.DayOfWeek: return (int)Value.DayOfWeek;
                case TimeType.DayOfMonth: return Value.Day;
                case TimeType.DayOfYear: return Value.DayOfYear;
                case TimeType.HourOfDay: return Value.Hour;
                case TimeType.HourOfYear: return (Value.DayOfYear - 1) * 24 + Value.Hour;
                default: throw new ArgumentException("Invalid time type.", nameof(type));
            }
        }

        /// <summary>
        /// The smallest value <see cref="TimeValue"/> gives: 1 for months and days of the month
        /// and year, 0 otherwise.
        /// </summary>
        public static int TimeValueMinimum(TimeType type)
        {
            switch (type)
            {
                case TimeType.Month:
                case TimeType.DayOfMonth:
                case TimeType.DayOfYear:
                    return 1;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// The standard time of this clock time: an hour earlier while daylight saving time is in
        /// force.
        /// </summary>
        public DaylightSample ToSolarTime(DaylightSavingTimeSettings settings)
        {
            return settings != null && settings.Enabled && Value >= settings.Begin.Value && Value < settings.End.Value
                ? new DaylightSample(Value.AddHours(-1))
                : this;
        }

        public override bool Equals(object? other) => Equals(other as DaylightSample);

        public bool Equals(DaylightSample? other) => other is not null && _Value == other._Value;

        public override int GetHashCode() => _Value.GetHashCode();

        public override string ToString() => Value.ToString("MMM dd, HH:mm");

        [DataMember(Name = "Value")]
        private DateTime _Value;
    }
}
