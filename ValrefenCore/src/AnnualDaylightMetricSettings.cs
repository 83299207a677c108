/*
 * Holds one AnnualDaylightAutonomySettings per DaylightMetric in an immutable dictionary keyed by
 * metric. The six-argument constructor fills six metrics. Validate then adds the supplementary and
 * excessive useful-daylight entries, derived from the useful-daylight entry, when they are
 * missing. Validate runs again after deserialization because the serializer does not call the
 * constructor. WithDaylightAutonomy returns a copy holding a new dictionary, and the static
 * presets are prebuilt instances from the same constructor with different thresholds and criteria.
 */
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    [DataContract(Namespace = ""), ImmutableObject(true)]
    public class AnnualDaylightMetricSettings: IEquatable<AnnualDaylightMetricSettings>
    {
        /// <summary>
        /// Not readonly, so Validate, ShallowCopyWith and the serializer can replace it. The
        /// dictionary is never changed in place; it is only swapped for a new one.
        /// </summary>
        [DataMember(Name = "DaylightAutonomy")]
        private ImmutableDictionary<DaylightMetric, AnnualDaylightAutonomySettings> _DaylightAutonomy;

        /// <summary>
        /// Same values as IES_LM_83_2012, except that the useful-daylight entry carries the
        /// criterion "[Average] &gt;= 0.80".
        /// </summary>
        public AnnualDaylightMetricSettings(): this(
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.75"),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.75"),
        new AnnualDaylightAutonomySettings(0, ValrefenUnitConversion.ToFootcandles(100), 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(2000), 0, 0.5, null), 
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(100), ValrefenUnitConversion.ToFootcandles(2000), 0.5, "[Average] >= 0.80"),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(1000), 0, 250, "[Spatial] <= 0.10")
        )
        {
        }

        /// <summary>
        /// The arguments follow the DaylightMetric keys in the order listed below.
        /// usefulDaylightAutonomy must not be null, because Validate reads its Minimum, Maximum and
        /// Temporal.
        /// </summary>
        public AnnualDaylightMetricSettings(
            AnnualDaylightAutonomySettings basicDaylightAutonomy,
            AnnualDaylightAutonomySettings continuousDaylightAutonomy,
            AnnualDaylightAutonomySettings minimumDaylightAutonomy,
            AnnualDaylightAutonomySettings maximumDaylightAutonomy,
            AnnualDaylightAutonomySettings usefulDaylightAutonomy,
            AnnualDaylightAutonomySettings annualSunlightExposure
            )
        {
            var metrics = new Dictionary<DaylightMetric, AnnualDaylightAutonomySettings>()
            {
                { DaylightMetric.BasicDaylightAutonomy, basicDaylightAutonomy },
                { DaylightMetric.ContinuousDaylightAutonomy, continuousDaylightAutonomy},
                { DaylightMetric.MinimumDaylightAutonomy, minimumDaylightAutonomy},
                { DaylightMetric.MaximumDaylightAutonomy, maximumDaylightAutonomy},
                { DaylightMetric.UsefulDaylightAutonomy, usefulDaylightAutonomy},
                { DaylightMetric.AnnualSunlightExposure, annualSunlightExposure}
            };
            // Only six keys are set here; Validate adds the two derived ones.
            _DaylightAutonomy = metrics.ToImmutableDictionary(); ;
           
            Validate();
        }

        [OnDeserializing]
        void OnDeserializingMethod(StreamingContext context)
        { 
        }

        /// <summary>
        /// Deserialized data may lack the derived entries, and this call fills them in. Entries
        /// that were stored keep their stored values and are not recomputed.
        /// </summary>
        [OnDeserialized]
        void OnDeserializedMethod(StreamingContext context)
        {
            Validate();
        }

        /// <summary>
        /// Fills gaps only and never overwrites an existing entry. The supplementary entry takes
        /// useful.Minimum as its Maximum, the excessive entry takes useful.Maximum as its Minimum,
        /// and both get Temporal 1 - useful.Temporal. With the defaults (ToFootcandles(100),
        /// ToFootcandles(2000), 0.5) this gives (0, ToFootcandles(100), 0.5) and
        /// (ToFootcandles(2000), 0, 0.5). PSBP_2015's Temporal of 0.8 gives about 0.2.
        /// </summary>
        private void Validate()
        {
            // Throws KeyNotFoundException if the dictionary lacks UsefulDaylightAutonomy. The
            // entry is read once, before either SetItem, so both derived entries use the same
            // source.
            var useful = DaylightAutonomy[DaylightMetric.UsefulDaylightAutonomy];

            if (!DaylightAutonomy.ContainsKey(DaylightMetric.UsefulDaylightAutonomySupplementary))
                _DaylightAutonomy = DaylightAutonomy.SetItem(DaylightMetric.UsefulDaylightAutonomySupplementary, new AnnualDaylightAutonomySettings(0, useful.Minimum, 1 - useful.Temporal, null));

            if (!DaylightAutonomy.ContainsKey(DaylightMetric.UsefulDaylightAutonomyExcessive))
                _DaylightAutonomy = DaylightAutonomy.SetItem(DaylightMetric.UsefulDaylightAutonomyExcessive, new AnnualDaylightAutonomySettings(useful.Maximum, 0, 1 - useful.Temporal, null));
        }

        private AnnualDaylightMetricSettings ShallowCopyWith(Action<AnnualDaylightMetricSettings> action)
        {
            // The copied hash cache needs no reset because GetHashCode below does not depend on
            // any field.
            var result = (AnnualDaylightMetricSettings) MemberwiseClone();
            action(result);
            return result;
        }

        public ImmutableDictionary<DaylightMetric, AnnualDaylightAutonomySettings> DaylightAutonomy => _DaylightAutonomy;
        
        /// <summary>
        /// Stores value as given without running Validate, so the copy has the two derived entries
        /// only if value already contains them.
        /// </summary>
        public AnnualDaylightMetricSettings WithDaylightAutonomy(ImmutableDictionary<DaylightMetric, AnnualDaylightAutonomySettings> value)
        {
            return ShallowCopyWith(copy => copy._DaylightAutonomy = value);
        }

        #region IEquatable

        public override bool Equals(Object? other)
        {
            // other is typed as object, so this is a reference comparison.
            if (this == other)
                return true;

            if (other == null)
                return false;

            if (GetType() != other.GetType())
                return false;

            return Equals((AnnualDaylightMetricSettings)other);
        }

        public bool Equals(AnnualDaylightMetricSettings? other)
        {
            if (other == null)
                return false;

            var comparer = new MemberwiseSingleObjectComparer();
            // MemberwiseSingleObjectComparer decides whether the two dictionaries match.
            if (!comparer.Equals(_DaylightAutonomy, other._DaylightAutonomy))
                return false;

            return true;
        }

        private int? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;

            // Hashes the constant 0, so every instance has the same hash. This stays consistent
            // with Equals however the dictionaries compare.
            _hashCodeCache = HashCodeCreator.Create(
               0
               );
            return _hashCodeCache.Value;
        }

        #endregion

        #region Presets

        /// <summary>
        /// Each preset is built once when the type is initialized and shared by every caller. The
        /// With methods return copies, so callers cannot alter a shared preset.
        /// </summary>
        public static AnnualDaylightMetricSettings IES_LM_83_2012 { get; } = new AnnualDaylightMetricSettings(
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.75"),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.75"),
        new AnnualDaylightAutonomySettings(0, ValrefenUnitConversion.ToFootcandles(100), 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(2000), 0, 0.5, null),       
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(100), ValrefenUnitConversion.ToFootcandles(2000), 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(1000), 0, 250, "[Spatial] <= 0.10")
        );

        /// <summary>
        /// Differs from IES_LM_83_2012 in four ways: the 0.50 spatial criterion, the 3000 upper
        /// threshold for maximum and useful daylight, a useful-daylight Temporal of 0.8 with the
        /// criterion "[Average] &gt;= 0.80", and no ASE criterion.
        /// </summary>
        public static AnnualDaylightMetricSettings PSBP_2015 { get; } = new AnnualDaylightMetricSettings(
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.50"),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.50"),
        new AnnualDaylightAutonomySettings(0, ValrefenUnitConversion.ToFootcandles(100), 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(3000), 0, 0.5, null),        
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(100), ValrefenUnitConversion.ToFootcandles(3000), 0.8, "[Average] >= 0.80"),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(1000), 0, 250, null)
        );

        /// <summary>
        /// Matches IES_LM_83_2012 except for the 0.55 spatial criterion on the first two entries.
        /// The 75 and 90 presets below differ only in that number, and the 75 preset equals
        /// IES_LM_83_2012.
        /// </summary>
        public static AnnualDaylightMetricSettings LEED_V4_EQC7_OPTION1_55 { get; } = new AnnualDaylightMetricSettings(
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.55"),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.55"),
        new AnnualDaylightAutonomySettings(0, ValrefenUnitConversion.ToFootcandles(100), 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(2000), 0, 0.5, null),       
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(100), ValrefenUnitConversion.ToFootcandles(2000), 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(1000), 0, 250, "[Spatial] <= 0.10")
        );

        public static AnnualDaylightMetricSettings LEED_V4_EQC7_OPTION1_75 { get; } = new AnnualDaylightMetricSettings(
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.75"),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.75"),
        new AnnualDaylightAutonomySettings(0, ValrefenUnitConversion.ToFootcandles(100), 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(2000), 0, 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(100), ValrefenUnitConversion.ToFootcandles(2000), 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(1000), 0, 250, "[Spatial] <= 0.10")
        );

        public static AnnualDaylightMetricSettings LEED_V4_EQC7_OPTION1_90 { get; } = new AnnualDaylightMetricSettings(
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.90"),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(300), 0, 0.5, "[Spatial] >= 0.90"),
        new AnnualDaylightAutonomySettings(0, ValrefenUnitConversion.ToFootcandles(100), 0.5, null),    
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(2000), 0, 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(100), ValrefenUnitConversion.ToFootcandles(2000), 0.5, null),
        new AnnualDaylightAutonomySettings(ValrefenUnitConversion.ToFootcandles(1000), 0, 250, "[Spatial] <= 0.10")
        );

        #endregion
    }
}
