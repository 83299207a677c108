/*
 * Immutable, serializable yearly occupancy schedule made of a pool of DailySchedule values plus
 * 365 indices that map each day of the year to one of them. Instances are built either from
 * explicit schedules and indices or from weekday, weekend and optional holiday schedules. They
 * change only through With methods that clone via ShallowCopyWith, resetting the cached hash and,
 * where schedules or indices change, the cached occupied-hours total. Occupancy reads a value by
 * day index and then hour index, and four factory defaults are exposed individually and as a
 * dictionary keyed by Id.
 */
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;
using System;
using Valrefen.Core.Serialization;
using System.Collections.Generic;
using System.Linq;

namespace Valrefen.Core
{
    /// <summary>
    /// Defines a daily occupancy and lighting power schedule across all days of a year.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class YearlySchedule : IEquatable<YearlySchedule>
    {
        #region Fields

        [DataMember(Name = "Id")]
        private string _Id;

        [DataMember(Name = "Name")]
        private string _Name;

        [DataMember(Name = "DaySchedules")]
        private ImmutableArray<DailySchedule> _DaySchedules;

        /// <summary>
        /// Each entry is an index into _DaySchedules. The count of 365 is checked only by the array
        /// constructor.
        /// </summary>
        [DataMember(Name = "DayScheduleIndices")]
        private ImmutableArray<int> _DayScheduleIndices;

        /// <summary>
        /// Used by the weekday/weekend constructor to lay out the days; Occupancy does not read it.
        /// </summary>
        [DataMember(Name = "FirstDayOfYear")]
        private DayOfWeek _FirstDayOfYear;

        /// <summary>
        /// Lazy cache for OccupiedHoursCount. It is not a DataMember, so it starts as null after
        /// deserialization. The With methods that change schedules or indices reset it, because
        /// MemberwiseClone would otherwise carry the old total.
        /// </summary>
        private int? _OccupiedHoursCount = null;

        /// <summary>
        /// Marks the built-in schedules and is included in both equality and hashing.
        /// </summary>
        [DataMember(Name = "FactoryDefault")]
        private bool _FactoryDefault;

        #endregion // Fields

        #region Standard Defaults

        /// <summary>
        /// AlwaysOccupied uses DailySchedule.Always for all 365 days.
        /// </summary>
        public static YearlySchedule AlwaysOccupied { get; } = new YearlySchedule("52DDFB2E-D943-47AA-94F8-E7A212C32063", "<Always Occupied>", DailySchedule.Always).WithFactoryDefault(true);

        /// <summary>
        /// Office schedule on weekdays and Never on weekends, with the year starting on Monday. The
        /// three listed samples are switched to the Never holiday schedule through their
        /// day-of-year values.
        /// </summary>
        public static YearlySchedule CommonOffice { get; } = new YearlySchedule("D0D24694-963D-4B92-8133-46B9520EC50E", "<Common Office>", DailySchedule.CommonOffice, DailySchedule.Never, DayOfWeek.Monday, DailySchedule.Never,
                                                       new[] { new DaylightSample(1, 1, 0, 0), new DaylightSample(7, 4, 0, 0), new DaylightSample(12, 25, 0, 0) }).WithFactoryDefault(true);

        public static YearlySchedule IES_LM_83_2012 { get; } = new YearlySchedule("12AF84E7-DD56-417F-A89A-7EA22F6B9559", "<IES LM-83-2012>", DailySchedule.IES_LM_83_2012).WithFactoryDefault(true);

        public static YearlySchedule PSBP_2015 { get; } = new YearlySchedule("68339CE2-FAA3-4569-9A3D-DF86802619ED", "<PSBP 2015>", DailySchedule.PSBP_2015).WithFactoryDefault(true);

        /// <summary>
        /// Static initializers run in textual order, so the four schedules must stay declared above
        /// Defaults, which reads them.
        /// </summary>
        public static ImmutableDictionary<string, YearlySchedule> Defaults { get; } = SetupDefault();

        private static ImmutableDictionary<string, YearlySchedule> SetupDefault()
        {
            // ToImmutableDictionary throws on duplicate keys, so the four Ids must stay distinct.
            return new YearlySchedule[] { AlwaysOccupied, CommonOffice, IES_LM_83_2012, PSBP_2015 }.ToImmutableDictionary(item => item.Id);
        }

        #endregion // Standard Defaults

        #region Constructors

        /// <summary>
        /// Chains to a single Always schedule for every day, with a null id and name passed on to
        /// EmptyIfNull.
        /// </summary>
        private YearlySchedule() : this(null, null) { }

        public YearlySchedule(string id, string name) : this(id, name, DailySchedule.Always) { }

        /// <summary>
        /// One schedule sits at index 0, and 365 zeros make every day use it.
        /// </summary>
        public YearlySchedule(string id, string name, DailySchedule daySchedule) : this(id, name,
                                                                                         new[] { daySchedule },
                                                                                         Enumerable.Repeat(0, 365).ToList()) { }

        public YearlySchedule(string id, string name, IEnumerable<DailySchedule> daySchedules, IEnumerable<int> dayScheduleIndices) : this(id, name, daySchedules.ToImmutableArray(), dayScheduleIndices.ToImmutableArray()) { }

        /// <summary>
        /// Only the counts are validated. Index values are not range-checked here, so a bad one
        /// surfaces later in Occupancy or OccupiedHoursCount. FirstDayOfYear is set to Sunday
        /// whatever the indices describe.
        /// </summary>
        public YearlySchedule(string id, string name, ImmutableArray<DailySchedule> daySchedules, ImmutableArray<int> dayScheduleIndices)
        {
            if (daySchedules.Length < 1) throw new ArgumentException("There must be at least 1 day schedule.");
            if (dayScheduleIndices.Length != 365) throw new ArgumentException("There must be exactly 365 indices (one for each day in the year).");

            _Id = id.EmptyIfNull();
            _Name = name.EmptyIfNull();
            _DaySchedules = daySchedules;
            _DayScheduleIndices = dayScheduleIndices;
            _FirstDayOfYear = DayOfWeek.Sunday;
        }

        public YearlySchedule(string id, string name, DailySchedule weekdaySchedule, DailySchedule weekendSchedule, DayOfWeek firstDayOfYear) : this(id, name, weekdaySchedule, weekendSchedule, firstDayOfYear, null, null) { }

        /// <summary>
        /// Builds the pool with weekday at index 0, weekend at index 1 and, only when both holiday
        /// arguments are non-null, holiday at index 2.
        /// </summary>
        public YearlySchedule(string id, string name, DailySchedule weekdaySchedule, DailySchedule weekendSchedule, DayOfWeek firstDayOfYear, DailySchedule holidaySchedule, IEnumerable<DaylightSample> holidays)
        {
            var daySchedules = new List<DailySchedule>();

            int weekdayIndex = daySchedules.Count;
            daySchedules.Add(weekdaySchedule);

            int weekendIndex = daySchedules.Count;
            daySchedules.Add(weekendSchedule);

            // Day q of the year gets weekday (q + firstDayOfYear) % 7 in DayOfWeek numbering,
            // where Sunday is 0. Example with Monday (1): q = 0 gives Monday and index 0; q = 5
            // gives Saturday and index 1; q = 6 gives 7 % 7 = 0, Sunday and index 1.
            var dayScheduleIndices = Enumerable.Range(0, 365).Select(q => (q + (int)firstDayOfYear) % 7).Select(day => IsWeekend((DayOfWeek)day) ? weekendIndex : weekdayIndex).ToList();

            if (holidaySchedule != null && holidays != null)
            {
                int holidayScheduleIndex = daySchedules.Count;
                daySchedules.Add(holidaySchedule);

                foreach (var sample in holidays)
                {
                    // Day-of-year values are treated as 1-based, and a value outside 1..365 throws
                    // from the list indexer. A holiday overrides the weekday or weekend index
                    // already set, and duplicate samples just write the same index again.
                    dayScheduleIndices[sample.TimeValue(TimeType.DayOfYear) - 1] = holidayScheduleIndex;
                }
            }

            _Id = id.EmptyIfNull();
            _Name = name.EmptyIfNull();
            _DaySchedules = daySchedules.ToImmutableArray();
            _DayScheduleIndices = dayScheduleIndices.ToImmutableArray();
            _FirstDayOfYear = firstDayOfYear;
        }

        /// <summary>
        /// Saturday and Sunday are the only weekend days.
        /// </summary>
        private static bool IsWeekend(DayOfWeek day)
        {
            switch (day)
            {
                case DayOfWeek.Sunday:
                case DayOfWeek.Saturday: return true;
                default: return false;
            }
        }

        /// <summary>
        /// Every With method goes through here. MemberwiseClone copies all fields, including both
        /// caches. The hash cache is cleared here, while each caller clears _OccupiedHoursCount
        /// itself when it touches schedules or indices. The original object is never modified.
        /// </summary>
        private YearlySchedule ShallowCopyWith(Action<YearlySchedule> action)
        {
            var copy = (YearlySchedule)MemberwiseClone();
            copy._hashCodeCache = null;
            action.Invoke(copy);
            return copy;
        }
        #endregion // Constructors

        #region Properties

        public string Id => _Id;

        public YearlySchedule WithId(string value)
        {
            return ShallowCopyWith(copy => copy._Id = value);
        }

        public string Name => _Name;

        public YearlySchedule WithName(string value)
        {
            return ShallowCopyWith(copy => copy._Name = value);
        }

        public ImmutableArray<DailySchedule> DaySchedules => _DaySchedules;

        public YearlySchedule WithDaySchedules(IEnumerable<DailySchedule> value)
        {
            return ShallowCopyWith(copy => { copy._DaySchedules = value.ToImmutableArray<DailySchedule>(); copy._OccupiedHoursCount = null; });
        }

        public YearlySchedule WithDaySchedule(DailySchedule oldSchedule, DailySchedule newSchedule)
        {
            // IndexOf uses default equality. When oldSchedule is absent it yields -1, and the next
            // overload then returns this unchanged.
            return WithDaySchedule(DaySchedules.IndexOf(oldSchedule), newSchedule);
        }

        public YearlySchedule WithDaySchedule(int oldScheduleIndex, DailySchedule newSchedule)
        {
            // Replaces the entry in place, so every day pointing at that index switches to
            // newSchedule. An index beyond the pool throws from SetItem.
            return oldScheduleIndex < 0 ? this : ShallowCopyWith(copy => { copy._DaySchedules = DaySchedules.SetItem(oldScheduleIndex, newSchedule); copy._OccupiedHoursCount = null; });
        }

        public YearlySchedule WithDaySchedule(DailySchedule schedule)
        {
            // Adds the schedule only when it is absent, so the pool gains no duplicate through
            // this path; day indices are left untouched.
            return DaySchedules.Contains(schedule) ? this : ShallowCopyWith(copy => { copy._DaySchedules = DaySchedules.Add(schedule); copy._OccupiedHoursCount = null; });
        }

        public YearlySchedule WithDaySchedules(IList<DailySchedule> oldSchedules, IList<DailySchedule> newSchedules)
        {
            var copy = this;
            // Pairs are applied in order, each on the result of the previous one, so newSchedules
            // must have at least as many items as oldSchedules. Each lookup sees earlier
            // replacements: if an earlier new schedule equals a later old one, the later pair
            // replaces it again.
            for (int foreach_index = 0; foreach_index < oldSchedules.Count; foreach_index++)
            {
                copy = copy.WithDaySchedule(oldSchedules[foreach_index], newSchedules[foreach_index]);
            }
            return copy;
        }

        public ImmutableArray<int> DayScheduleIndices => _DayScheduleIndices;

        public YearlySchedule WithDayScheduleIndicies(IEnumerable<int> value)
        {
            // Unlike the array constructor, this method does not check the length.
            return ShallowCopyWith(copy => { copy._DayScheduleIndices = value.ToImmutableArray(); copy._OccupiedHoursCount = null; });
        }

        public YearlySchedule WithDayScheduleIndicies(int index, int scheduleIndex)
        {
            // Here index is the 0-based day and scheduleIndex is the pool position. scheduleIndex
            // is not checked against DaySchedules.
            return ShallowCopyWith(copy => { copy._DayScheduleIndices = this.DayScheduleIndices.SetItem(index, scheduleIndex); copy._OccupiedHoursCount = null; });
        }

        /// <summary>
        /// The schedule is added first if it is missing. Its index is then looked up on the copy
        /// that holds it.
        /// </summary>
        public YearlySchedule WithDayScheduleIndicies(int index, DailySchedule schedule)
        {
            var withSchedule = WithDaySchedule(schedule);
            return withSchedule.WithDayScheduleIndicies(index, withSchedule.DaySchedules.IndexOf(schedule));
        }

        /// <summary>
        /// The 0-indexed first day of the year.
        /// </summary>
        public DayOfWeek FirstDayOfYear => _FirstDayOfYear;

        public YearlySchedule WithFirstDayOfYear(DayOfWeek value)
        {
            return ShallowCopyWith(copy => copy._FirstDayOfYear = value);
        }

        public int OccupiedHoursCount
        {
            get
            {
                // For each of the 365 days, counts the positive hourly values of that day's
                // schedule, so partial occupancy counts as a full hour. Example: a schedule with 9
                // positive values used on 260 days, plus one with none used on 105 days, gives
                // 2340.
                if (_OccupiedHoursCount == null) _OccupiedHoursCount = Convert.ToInt32(DayScheduleIndices.Select(i => DaySchedules[i].Values.Select(q => q > 0 ? 1.0 : 0.0).Sum()).Sum());
                return _OccupiedHoursCount.Value;
            }
        }

        public double Occupancy(DaylightSample sample)
        {
            // Both indices are offset by their minimum time value, so the first day and first hour
            // map to [0][0]. The day index picks a pool entry through DayScheduleIndices, and the
            // hour index then selects that schedule's value.
            int day_index = sample.TimeValue(TimeType.DayOfYear) - DaylightSample.TimeValueMinimum(TimeType.DayOfYear);
            int hour_index = sample.TimeValue(TimeType.HourOfDay) - DaylightSample.TimeValueMinimum(TimeType.HourOfDay);

            return this.DaySchedules[this.DayScheduleIndices[day_index]].Values[hour_index];
        }

        public bool FactoryDefault => _FactoryDefault;

        public YearlySchedule WithFactoryDefault(bool value)
        {
            return ShallowCopyWith(copy => copy._FactoryDefault = value);
        }

        #endregion // Properties

        #region ToString

        public override string ToString()
        {
            // 8760 is 365 × 24, the hours of the year that the count is shown against.
            return $"{Name} ({OccupiedHoursCount}/8760)";
        }

        #endregion // ToString

        #region Equals & GetHashCode

        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other)) { return true; }
            if (other is null) { return false; }
            // The exact type must match, so a subclass instance never equals a YearlySchedule.
            if (GetType() != other.GetType()) { return false; }
            return Equals((YearlySchedule)other);
        }

        public bool Equals(YearlySchedule other)
        {
            if (other is null) { return false; }
            // OccupiedHoursCount and the hash cache are left out because they derive from the
            // compared fields.
            var compare = new MemberwiseSingleObjectComparer();

            if (!compare.Equals(_Id, other._Id)) { return false; }
            if (!compare.Equals(_Name, other._Name)) { return false; }
            if (!compare.Equals(this._DaySchedules, other._DaySchedules)) { return false; }
            if (!compare.Equals(this._DayScheduleIndices, other._DayScheduleIndices)) { return false; }
            if (!compare.Equals(this._FirstDayOfYear, other._FirstDayOfYear)) { return false; }
            if (!compare.Equals(this._FactoryDefault, other._FactoryDefault)) { return false; }

            return true;
        }

        private int? _hashCodeCache = null;

        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue) { return _hashCodeCache.Value; }
            // Only scalar fields are hashed, and Equals compares all of them, so equal schedules
            // get equal hashes. Schedules that differ only in their arrays share a hash. The value
            // is cached on the first call and cleared by ShallowCopyWith.
            _hashCodeCache = HashCodeCreator.Create(_Id?.GetHashCode() ?? 0,
                                                    _Name?.GetHashCode() ?? 0,
                                                    this._FirstDayOfYear.GetHashCode(),
                                                    this._FactoryDefault.GetHashCode());
            return _hashCodeCache.Value;
        }

        #endregion // Equals & GetHashCode
    }
}
