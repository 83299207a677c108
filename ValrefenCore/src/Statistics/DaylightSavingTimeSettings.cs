/*
 * Holds a disabled or enabled flag and the clock-time window of daylight saving.
 * DaylightSample.ToSolarTime moves clock times one hour back when they fall from Begin (inclusive)
 * up to End (exclusive).
 */
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// When clocks run an hour ahead of standard time; off unless enabled.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class DaylightSavingTimeSettings
    {
        /// <summary>
        /// The default is disabled, from March 11 at 02:00 to November 4 at 02:00.
        /// </summary>
        public DaylightSavingTimeSettings()
            : this(false, new DaylightSample(3, 11, 2, 0), new DaylightSample(11, 4, 2, 0))
        {
        }

        public DaylightSavingTimeSettings(bool enabled, DaylightSample begin, DaylightSample end)
        {
            _Enabled = enabled;
            _Begin = begin;
            _End = end;
        }

        public bool Enabled => _Enabled;

        public DaylightSample Begin => _Begin;

        public DaylightSample End => _End;

        [DataMember(Name = "Enabled")]
        private bool _Enabled;

        [DataMember(Name = "Begin")]
        private DaylightSample _Begin;

        [DataMember(Name = "End")]
        private DaylightSample _End;
    }
}
