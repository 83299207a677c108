/*
 * Holds the outcome of one layout run as an immutable record: four numeric values, a region
 * layout, a world file path and statistics. The three constructors chain into the seven-argument
 * one, so the null fallbacks are written in one place. Every change goes through a With method,
 * which clones the instance, clears the cached hash on the clone and sets one field there, leaving
 * the original untouched. Equals compares all seven fields, while GetHashCode computes its value
 * once per instance and reuses it.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Helios
{
    /// <summary>
    /// Outcome of one layout run. The constructors turn a null layout, path or statistics into
    /// empty values.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class LuminaireLayoutAssistantResult : IEquatable<LuminaireLayoutAssistantResult>
    {
        /// <summary>
        /// Passes zeros and a null layout down the chain, so a default instance has an empty
        /// layout, an empty path and empty statistics, and IsCalculated reads false.
        /// </summary>
        public LuminaireLayoutAssistantResult()
            :this(
                estimationConfidence: 0d,
                result: 0d,
                luminaireCount: 0d,
                lightingPowerDensity: 0d,
                layout: null)
        {

        }

        /// <summary>
        /// Builds an uncalculated result: the world file path is empty, so IsCalculated is false.
        /// </summary>
        public LuminaireLayoutAssistantResult(
            double estimationConfidence,
            double result,
            double luminaireCount,
            double lightingPowerDensity,
            RegionLayoutResult layout)
            :this(
                estimationConfidence: estimationConfidence,
                result: result,
                luminaireCount: luminaireCount,
                lightingPowerDensity: lightingPowerDensity,
                layout: layout,
                worldFilePath: null,
                statistics: null)
        {

        }

        /// <summary>
        /// Full form; every other constructor ends here.
        /// </summary>
        public LuminaireLayoutAssistantResult(
            double estimationConfidence,
            double result,
            double luminaireCount,
            double lightingPowerDensity,
            RegionLayoutResult layout,
            string worldFilePath,
            Statistics statistics)
        {
            _EstimationConfidence = estimationConfidence;
            _Result = result;
            _LuminaireCount = luminaireCount;
            _LightingPowerDensity = lightingPowerDensity;
            // These fallbacks run only in this constructor. The With methods store their argument
            // as given, so WithLayout(null) or WithStatistics(null) produce a copy whose field is
            // null.
            _Layout = layout ?? new RegionLayoutResult();
            _WorldFilePath = worldFilePath ?? string.Empty;
            _Statistics = statistics ?? new Statistics();
        }

        /// <summary>
        /// The copy shares its Layout and Statistics references with the original.
        /// </summary>
        private LuminaireLayoutAssistantResult ShallowCopyWith(Action<LuminaireLayoutAssistantResult> action)
        {
            var copy = (LuminaireLayoutAssistantResult)MemberwiseClone();
            // MemberwiseClone also copies the cached hash. Without this reset, a copy whose field
            // the action then changes would keep reporting the original's hash while Equals says
            // the two differ.
            copy._hashCodeCache = null;
            // The action writes only to the copy. Nothing catches an exception from it, so a
            // throwing action propagates to the caller of the With method.
            action(copy);
            return copy;
        }

        /// <summary>
        /// Serialized with the other values; data stored without it reads 0 here.
        /// </summary>
        [DataMember(Name = nameof(EstimationConfidence))]
        private double _EstimationConfidence;
        public double EstimationConfidence => _EstimationConfidence;
        public LuminaireLayoutAssistantResult WithEstimationConfidence(double value) => ShallowCopyWith(copy => copy._EstimationConfidence = value);

        /// <summary>
        /// The serialized names come from nameof. Renaming a public property therefore changes its
        /// stored name, and data saved under the old name no longer fills the field.
        /// </summary>
        [DataMember(Name = nameof(Result))]
        private double _Result;
        public double Result => _Result;
        /// <summary>
        /// For example, r.WithResult(5) returns a new instance whose Result is 5, while r still
        /// holds its old value and its cached hash.
        /// </summary>
        public LuminaireLayoutAssistantResult WithResult(double value) => ShallowCopyWith(copy => copy._Result = value);

        [DataMember(Name = nameof(LuminaireCount))]
        private double _LuminaireCount;
        public double LuminaireCount => _LuminaireCount;
        public LuminaireLayoutAssistantResult WithLuminaireCount(double value) => ShallowCopyWith(copy => copy._LuminaireCount = value);

        [DataMember(Name = nameof(LightingPowerDensity))]
        private double _LightingPowerDensity;
        public double LightingPowerDensity => _LightingPowerDensity;
        public LuminaireLayoutAssistantResult WithLightingPowerDensity(double value) => ShallowCopyWith(copy => copy._LightingPowerDensity = value);

        [DataMember(Name = nameof(Layout))]
        private RegionLayoutResult _Layout;
        public RegionLayoutResult Layout => _Layout;
        public LuminaireLayoutAssistantResult WithLayout(RegionLayoutResult value) => ShallowCopyWith(copy => copy._Layout = value);

        [DataMember(Name = nameof(WorldFilePath))]
        private string _WorldFilePath;
        public string WorldFilePath => _WorldFilePath;
        /// <summary>
        /// On an uncalculated result, this is the step that makes IsCalculated true, as long as the
        /// value is not empty.
        /// </summary>
        public LuminaireLayoutAssistantResult WithWorldFilePath(string value) => ShallowCopyWith(copy => copy._WorldFilePath = value);

        /// <summary>
        /// True only once a world file path is set. A null path and an empty path both read as not
        /// calculated.
        /// </summary>
        public bool IsCalculated => !WorldFilePath.IsNullOrEmpty();

        /// <summary>
        /// Also serialized. The serializer does not run the constructor's fallback, so a missing
        /// value is replaced with empty statistics after deserialization.
        /// </summary>
        [DataMember(Name = nameof(Statistics))]
        private Statistics _Statistics;

        [OnDeserialized]
        private void OnDeserialized(StreamingContext context)
        {
            // Only Statistics gets a fallback here. A stream that lacks Layout or WorldFilePath
            // leaves those fields null after deserialization.
            _Statistics = _Statistics ?? new Statistics();
        }

        public Statistics Statistics => _Statistics;
        public LuminaireLayoutAssistantResult WithStatistics(Statistics value) => ShallowCopyWith(copy => copy._Statistics = value);

        public bool Equals(LuminaireLayoutAssistantResult other)
        {
            // Comparing an instance with itself returns true before any field comparison runs.
            if (ReferenceEquals(this, other))
                return true;
            if (other is null)
                return false;

            // A new comparer is made on each call. The fields are compared in declaration order,
            // and the && chain stops at the first field that differs.
            var comparer = new MemberwiseSingleObjectComparer();
            return comparer.Equals(_EstimationConfidence, other._EstimationConfidence)
                && comparer.Equals(_Result, other._Result)
                && comparer.Equals(_LuminaireCount, other._LuminaireCount)
                && comparer.Equals(_LightingPowerDensity, other._LightingPowerDensity)
                && comparer.Equals(_Layout, other._Layout)
                && comparer.Equals(_WorldFilePath, other._WorldFilePath)
                && comparer.Equals(_Statistics, other._Statistics);
        }

        /// <summary>
        /// An object of any other type becomes null through the as cast and so compares unequal.
        /// </summary>
        public override bool Equals(object obj) => Equals(obj as LuminaireLayoutAssistantResult);

        private int? _hashCodeCache;

        public override int GetHashCode()
        {
            // Returning the cached value is safe because an instance's fields change only on a
            // fresh copy inside ShallowCopyWith, before anyone can read that copy's hash.
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;

            // Null reference fields hash as 0.
            var hashCode = HashCodeCreator.Create(
                _EstimationConfidence.GetHashCode(),
                _Result.GetHashCode(),
                _LuminaireCount.GetHashCode(),
                _LightingPowerDensity.GetHashCode(),
                _Layout?.GetHashCode() ?? 0,
                _WorldFilePath?.GetHashCode() ?? 0,
                _Statistics?.GetHashCode() ?? 0);

            _hashCodeCache = hashCode;
            return hashCode;
        }
    }
}
