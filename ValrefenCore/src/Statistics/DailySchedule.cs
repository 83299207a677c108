/*
 * Holds a named occupancy fraction for each hour of the day, from preset blocks of fully occupied
 * hours or from any 24 values, and serializes the name and values as data members. Equality
 * compares both the name and the values.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// The occupancy of each of the 24 hours of a day, from 0 (empty) to 1 (occupied).
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class DailySchedule : IEquatable<DailySchedule>
    {
        public static DailySchedule Always { get; } = Hours("<Always Occupied>", 0, 24);

        public static DailySchedule Never { get; } = Hours("<Never Occupied>", 0, 0);

        /// <summary>
        /// 8:00 to 17:00.
        /// </summary>
        public static DailySchedule CommonOffice { get; } = Hours("<Common Office>", 8, 17);

        /// <summary>
        /// 8:00 to 18:00, the analysis period of IES LM-83-12.
        /// </summary>
        public static DailySchedule IES_LM_83_2012 { get; } = Hours("<IES LM-83-2012>", 8, 18);

        /// <summary>
        /// 9:00 to 15:30, the school day of the Priority School Building Programme.
        /// </summary>
        public static DailySchedule PSBP_2015 { get; } = new("<PSBP 2015>", Hours("", 9, 15).Values.SetItem(15, 0.5));

        /// <summary>
        /// Each hour h with first &lt;= h &lt; end gets 1, and every other hour gets 0; for
        /// example, (8, 17) fills hours 8 through 16, nine hours.
        /// </summary>
        private static DailySchedule Hours(string name, int first, int end) => new(name, Enumerable.Range(0, 24).Select(h => h >= first && h < end ? 1.0 : 0.0));

        public DailySchedule(string name, IEnumerable<double> values)
        {
            _Name = name;
            // The sequence is enumerated once into an immutable array before its length is
            // checked.
            _Values = values.ToImmutableArray();
            // Any count other than 24, including an empty sequence, throws.
            if (_Values.Length != 24) throw new ArgumentException("There must be exactly 24 hourly values.");
        }

        public string Name => _Name;

        public ImmutableArray<double> Values => _Values;

        public override bool Equals(object? other) => Equals(other as DailySchedule);

        /// <summary>
        /// Values must match position by position, so a shifted schedule with the same name is not
        /// equal.
        /// </summary>
        public bool Equals(DailySchedule? other) => other is not null && Name == other.Name && Values.SequenceEqual(other.Values);

        /// <summary>
        /// Equal schedules have equal value sums, so this hash agrees with Equals.
        /// </summary>
        public override int GetHashCode() => HashCodeCreator.Create(Name?.GetHashCode() ?? 0, Values.Sum().GetHashCode());

        public override string ToString() => Name;

        [DataMember(Name = "Name")]
        private string _Name;

        [DataMember(Name = "Values")]
        private ImmutableArray<double> _Values;
    }
}
