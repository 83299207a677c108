/*
 * Stores whether calculation-point results are enabled and which results settings they refer to,
 * as an immutable, data-contract-serializable value. WithEnabled and WithResultsSettingsId clone
 * the instance through ShallowCopyWith and change one field on the clone, and Equals and the
 * cached GetHashCode both work over the two fields.
 */
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    [DataContract(Namespace = ""), ImmutableObject(true)]
    public class AnnualDaylightCalcPointsSettings: IEquatable<AnnualDaylightCalcPointsSettings>
    {
        /// <summary>
        /// Serialized under fixed names. The fields are not readonly so that ShallowCopyWith and
        /// the serializer can write them.
        /// </summary>
        [DataMember(Name = "Enabled")]
        private bool _Enabled;

        [DataMember(Name = "ResultsSettingsId")]
        private string _ResultsSettingsId;

        /// <summary>
        /// Defaults to disabled with a null id.
        /// </summary>
        public AnnualDaylightCalcPointsSettings() : this(false, null)
        { 
        }

        public AnnualDaylightCalcPointsSettings(bool enabled, string resultsSettingsId)
        {
            _Enabled = enabled;
            _ResultsSettingsId = resultsSettingsId;
        }

        private AnnualDaylightCalcPointsSettings ShallowCopyWith(Action<AnnualDaylightCalcPointsSettings> action)
        {
            var result = (AnnualDaylightCalcPointsSettings)MemberwiseClone();
            // The clone inherits the source's cached hash, so the cache is cleared before the
            // field changes; the clone then hashes its own values.
            result._hashCodeCache = null;
            action(result);
            return result;
        }

        public bool Enabled => _Enabled;

        public AnnualDaylightCalcPointsSettings WithEnabled(bool value)
        {
            return ShallowCopyWith(copy => copy._Enabled = value);
        }

        public string ResultsSettingsId => _ResultsSettingsId;

        public AnnualDaylightCalcPointsSettings WithResultsSettingsId(string value)
        {
            return ShallowCopyWith(copy => copy._ResultsSettingsId = value);
        }

        public override string ToString()
        {
            // An enabled instance with id abc gives "True, abc". A null id leaves an empty part
            // after the comma.
            return $"{this.Enabled}, {this.ResultsSettingsId}";
        }

        #region IEquatable

        public override bool Equals(Object? other)
        {
            // other is typed as object, so this is a reference comparison.
            if (this == other)
                return true;

            if (other == null)
                return false;

            // Requires an exact type match, so instances of derived types never compare equal.
            if (GetType() != other.GetType())
                return false;

            return Equals((AnnualDaylightCalcPointsSettings)other);
        }

        public bool Equals(AnnualDaylightCalcPointsSettings? other)
        {
            if (other == null)
                return false;

            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_Enabled, other._Enabled))
                return false;

            if (!comparer.Equals(_ResultsSettingsId, other._ResultsSettingsId))
                return false;

            return true;
        }

        private int? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;

            // A null id hashes as 0.
            _hashCodeCache = HashCodeCreator.Create(
                _Enabled.GetHashCode(),
                _ResultsSettingsId?.GetHashCode() ?? 0
                );
            return _hashCodeCache.Value;
        }

        #endregion
    }
}
