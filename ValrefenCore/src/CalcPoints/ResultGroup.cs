/*
 * Holds an immutable set of series results and answers queries by layer, by layer and metric, by
 * series and by definition. Two indexes are built lazily from Results on first use: a lookup by
 * definition id, and a nested dictionary keyed by layer id and then by metric. Neither index is
 * serialized, so a deserialized instance rebuilds them on demand. Equality compares the result
 * arrays, and the hash code is a fixed value.
 */
using Valrefen.Core.Serialization;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class ResultGroup : IEquatable<ResultGroup>
    {
        [DataMember(Name = "Results")]
        private ImmutableArray<SeriesResult> _Results;
        private ILookup<String, SeriesResult>? _DefinitionIdLookup;
        private Dictionary<String, Dictionary<Metric, List<SeriesResult>>>? _LayerMetricLookup;

        public ResultGroup()
            :this(null)
        {

        }

        public ResultGroup(IEnumerable<SeriesResult>? results)
        {
            // A null sequence, including the one passed by the parameterless constructor, becomes
            // an empty array.
            _Results = (results ?? Enumerable.Empty<SeriesResult>()).ToImmutableArray();
        }

        public ImmutableArray<SeriesResult> Results { get { return _Results; } }

        #region Find Methods

        public IEnumerable<SeriesResult> FindResults(String layer)
        {
            // Returns every result in the layer across all its metrics; when a step of the chain
            // yields null, ?. stops it and EmptyIfNullValrefen receives null.
            return (LayerMetricLookup?.GetValueOrDefaultValrefen(layer)
                ?.SelectMany(kvp => kvp.Value))
                .EmptyIfNullValrefen();
        }

        public IEnumerable<SeriesResult> FindResults(String layer, Metric metric)
        {
            return (LayerMetricLookup?.GetValueOrDefaultValrefen(layer)
                ?.GetValueOrDefaultValrefen(metric))
                .EmptyIfNullValrefen();
        }

        public IEnumerable<SeriesResult> FindResults(Series series)
        {
            // This scans all results linearly, and a result matches only when both its definition
            // id and its series id agree.
            return Results
                .Where(r => r.DefinitionId == series.DefinitionId && r.SeriesId == series.Id);
        }

        public IEnumerable<SeriesResult> FindResults(Definition definition)
        {
            // The ILookup indexer returns an empty sequence for an unknown definition id instead
            // of throwing.
            return DefinitionIdLookup[definition.Id];
        }
        #endregion

        #region Lookup Methods

        public ILookup<String, SeriesResult> DefinitionIdLookup
        {
            get
            {
                // Built on the first read and reused; Results never changes after construction, so
                // the cache stays valid.
                return _DefinitionIdLookup
                    ??= Results.ToLookup(r => r.DefinitionId);
            }
        }

        private Dictionary<String, Dictionary<Metric, List<SeriesResult>>> LayerMetricLookup
        {
            get
            {
                if (_LayerMetricLookup is null)
                {
                    var dic = new Dictionary<String, Dictionary<Metric, List<SeriesResult>>>();

                    // Groups by layer id, then by metric within each layer, with each group kept
                    // as a list; three results on one layer with two metrics give one layer entry
                    // holding two lists. Dictionary rejects null keys, so every result needs a
                    // non-null LayerId.
                    foreach (var group in Results.GroupBy(r => r.LayerId))
                    {
                        var dic2 = new Dictionary<Metric, List<SeriesResult>>();

                        foreach (var group2 in group.GroupBy(r => r.Metric))
                        {
                            dic2[group2.Key] = group2.ToList();
                        }

                        dic[group.Key] = dic2;
                    }

                    _LayerMetricLookup = dic;
                }

                return _LayerMetricLookup;
            }
        }
        #endregion

        #region Equality
        public override bool Equals(Object? other)
        {
            if (this == other) { return true; }
            if(other is null) { return false; }
            if (other.GetType() != GetType()) { return false; }
            return Equals((ResultGroup)other);
        }

        public Boolean Equals(ResultGroup? other)
        {
            if (other is null) { return false; }
            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(this._Results, other._Results) ){ return false; }

            return true;
        }

        private Int32? _hashCodeCache;
        public override int GetHashCode()
        {
            if(_hashCodeCache != null) { return (Int32)_hashCodeCache; }

            // Only the constant 0 feeds the hash, so all instances share one hash code, which
            // stays consistent with Equals.
            _hashCodeCache = HashCodeCreator.Create(
                 0
                 );
            return (Int32)_hashCodeCache;
        }
        #endregion
    }
}
