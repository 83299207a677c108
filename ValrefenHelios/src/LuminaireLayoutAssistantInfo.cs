/*
 * Describes one luminaire layout assistant input as an immutable value: file paths, an id, a
 * luminaire definition, a set of calculation point ids, string key-value data and a supplemental
 * light flag. The constructor turns null arguments into empty values, while the With methods each
 * return a modified clone through ShallowCopyWith and store their value as given. Equality
 * compares all seven fields memberwise; the hash covers only five of them and is cached per
 * instance.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Core;

namespace Valrefen.Helios
{
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class LuminaireLayoutAssistantInfo : IEquatable<LuminaireLayoutAssistantInfo>
    {
        /// <summary>
        /// Passes null for every argument, so the result has empty strings, a new luminaire
        /// definition, an empty set and an empty dictionary.
        /// </summary>
        public LuminaireLayoutAssistantInfo()
            :this(
                environmentFilePath: null,
                luminaireEntityFileName: null,
                luminaireId: null,
                luminaire: null,
                calcPointsIds: null,
                customData: null,
                includesSupplementalLight: false)
        {

        }

        public LuminaireLayoutAssistantInfo(
            string environmentFilePath,
            string luminaireEntityFileName,
            string luminaireId,
            LuminaireLayoutAssistantLuminaireDefinition luminaire,
            IEnumerable<string> calcPointsIds,
            IReadOnlyDictionary<string, string> customData,
            bool includesSupplementalLight)
        {
            // Null strings become empty strings, but only in the constructor; the With setters
            // below do not normalize their input.
            _EnvironmentFilePath = environmentFilePath ?? string.Empty;
            _LuminaireEntityFileName = luminaireEntityFileName ?? string.Empty;
            _LuminaireId = luminaireId ?? string.Empty;
            _Luminaire = luminaire ?? new LuminaireLayoutAssistantLuminaireDefinition();
            // Converting to an immutable hash set drops duplicate ids, so the ids a, a, b give a
            // set of two. The dictionary is also converted, so later changes to a mutable
            // dictionary passed in by the caller do not reach this object.
            _CalcPointsIds = calcPointsIds.EmptyIfNullValrefen().ToImmutableHashSet();
            _CustomData = customData.EmptyIfNullValrefen().ToImmutableDictionary();
            _IncludesSupplementalLight = includesSupplementalLight;
        }

        /// <summary>
        /// Returns the original instance instead of a copy in three cases: action is null, cloning
        /// throws, or the action throws. Each case is logged, so a caller that needs to know
        /// whether the change applied can compare the result with the original by reference.
        /// </summary>
        private LuminaireLayoutAssistantInfo ShallowCopyWith(Action<LuminaireLayoutAssistantInfo> action)
        {
            if (action == null)
            {
                "LuminaireLayoutAssistantInfo.ShallowCopyWith: action is null, returning this".Log();
                return this;
            }
            try
            {
                var copy = (LuminaireLayoutAssistantInfo)MemberwiseClone();
                // Drops the hash cached from the original so the clone computes its own after the
                // field changes.
                copy._hashCodeCache = null;
                try
                {
                    action(copy);
                }
                catch (Exception e)
                {
                    // The partly modified clone is discarded here, and the original is returned
                    // unchanged.
                    e.Log("LuminaireLayoutAssistantInfo.ShallowCopyWith: Exception invoking action");
                    return this;
                }
                return copy;
            }
            catch (Exception e)
            {
                e.Log("LuminaireLayoutAssistantInfo.ShallowCopyWith: Exception in MemberwiseClone");
                return this;
            }
        }
        
        [DataMember(Name = nameof(EnvironmentFilePath))]
        private string _EnvironmentFilePath;
        public string EnvironmentFilePath => _EnvironmentFilePath;
        /// <summary>
        /// Stores the value as given, so null can end up here, unlike after construction;
        /// GetHashCode guards every reference field against null.
        /// </summary>
        public LuminaireLayoutAssistantInfo WithEnvironmentFilePath(string value) => ShallowCopyWith(copy => copy._EnvironmentFilePath = value);

        [DataMember(Name = nameof(LuminaireEntityFileName))]
        private string _LuminaireEntityFileName;
        public string LuminaireEntityFileName => _LuminaireEntityFileName;
        public LuminaireLayoutAssistantInfo WithLuminaireEntityFileName(string value) => ShallowCopyWith(copy => copy._LuminaireEntityFileName = value);

        [DataMember(Name = nameof(LuminaireId))]
        private string _LuminaireId;
        public string LuminaireId => _LuminaireId;
        public LuminaireLayoutAssistantInfo WithLuminaireId(string value) => ShallowCopyWith(copy => copy._LuminaireId = value);

        [DataMember(Name = nameof(Luminaire))]
        private LuminaireLayoutAssistantLuminaireDefinition _Luminaire;
        public LuminaireLayoutAssistantLuminaireDefinition Luminaire => _Luminaire;
        public LuminaireLayoutAssistantInfo WithLuminaire(LuminaireLayoutAssistantLuminaireDefinition value) => ShallowCopyWith(copy => copy._Luminaire = value);

        [DataMember(Name = nameof(CalcPointsIds))]
        private ImmutableHashSet<string> _CalcPointsIds;
        public ImmutableHashSet<string> CalcPointsIds => _CalcPointsIds;
        /// <summary>
        /// The set is stored as given, so it keeps the comparer it was built with rather than the
        /// default comparer the constructor's ToImmutableHashSet uses.
        /// </summary>
        public LuminaireLayoutAssistantInfo WithCalcPointsIds(ImmutableHashSet<string> value) => ShallowCopyWith(copy => copy._CalcPointsIds = value);

        [DataMember(Name = nameof(CustomData))]
        private ImmutableDictionary<string, string> _CustomData;
        public ImmutableDictionary<string, string> CustomData => _CustomData;
        public LuminaireLayoutAssistantInfo WithCustomData(ImmutableDictionary<string, string> value) => ShallowCopyWith(copy => copy._CustomData = value);

        [DataMember(Name = nameof(IncludesSupplementalLight))]
        private bool _IncludesSupplementalLight;
        public bool IncludesSupplementalLight => _IncludesSupplementalLight;
        public LuminaireLayoutAssistantInfo WithIncludesSupplementalLight(bool value) => ShallowCopyWith(copy => copy._IncludesSupplementalLight = value);

        public bool Equals(LuminaireLayoutAssistantInfo other)
        {
            if (ReferenceEquals(this, other))
                return true;
            if (other is null)
                return false;

            var comparer = new MemberwiseSingleObjectComparer();
            // Fields are checked in declaration order, and the first mismatch ends the comparison.
            return comparer.Equals(_EnvironmentFilePath, other._EnvironmentFilePath)
                && comparer.Equals(_LuminaireEntityFileName, other._LuminaireEntityFileName)
                && comparer.Equals(_LuminaireId, other._LuminaireId)
                && comparer.Equals(_Luminaire, other._Luminaire)
                && comparer.Equals(_CalcPointsIds, other._CalcPointsIds)
                && comparer.Equals(_CustomData, other._CustomData)
                && comparer.Equals(_IncludesSupplementalLight, other._IncludesSupplementalLight);
        }

        public override bool Equals(object obj) => Equals(obj as LuminaireLayoutAssistantInfo);

        private int? _hashCodeCache;

        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;

            // CalcPointsIds and CustomData are left out, so instances that differ only in those
            // collections share a hash and are told apart by Equals alone.
            var hashCode = HashCodeCreator.Create(
                _EnvironmentFilePath?.GetHashCode() ?? 0,
                _LuminaireEntityFileName?.GetHashCode() ?? 0,
                _LuminaireId?.GetHashCode() ?? 0,
                _Luminaire?.GetHashCode() ?? 0,
                _IncludesSupplementalLight.GetHashCode());

            _hashCodeCache = hashCode;
            return hashCode;
        }
    }
}
