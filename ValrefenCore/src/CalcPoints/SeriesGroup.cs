/*
 * Holds an ordered, immutable-marked set of Series, built directly or from definitions through
 * their CreateCalcPoints, and a null series input gives an empty set. A lookup keyed by definition
 * id is built on first use and cached, which is sound because the array is not changed afterwards.
 * Equality compares the serialized series array memberwise, and the hash code is cached after its
 * first computation.
 */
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
    public class SeriesGroup : IEquatable<SeriesGroup>
    {
        #region Constructors

        private SeriesGroup()
        {

        }
        public SeriesGroup(Definition definition)
            : this(new List<Definition>() { definition })
        {

        }
        public SeriesGroup(IEnumerable<Definition> definitions)
            : this(definitions.SelectMany(d => d.CreateCalcPoints()))
        {

        }
        public SeriesGroup(IEnumerable<Series> series)
        {
            // A null sequence becomes an empty array, so Series is never default after this
            // constructor.
            _Series = (series ?? Enumerable.Empty<Series>()).ToImmutableArray();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Serialized under the name Series through the private backing field.
        /// </summary>
        [DataMember(Name = nameof(Series))]
        private ImmutableArray<Series> _Series;
        public ImmutableArray<Series> Series => _Series;
        /// <summary>
        /// Total over all series, recomputed on each access.
        /// </summary>
        public int CalcPointsCount => this.Series.Sum(s => s.CalcPointsCount);

        #endregion

        #region Lookups

        public IEnumerable<Series> FindSeries(IEnumerable<SeriesResult> results)
        {
            // Each definition and series id pair, joined with a bar, is looked up only once.
            return results
                .DistinctBy(r => r.DefinitionId + "|" + r.SeriesId)
                .Select(FindSeries);
        }
        public Series FindSeries(SeriesResult result)
        {
            // Indexing a lookup with a missing key gives an empty sequence rather than throwing.
            return DefinitionIdLookup[result.DefinitionId].SingleOrDefaultIfMultiple(s => s.Id == result.SeriesId);
        }
        public IEnumerable<Series> FindSeries(Definition definition)
        {
            return DefinitionIdLookup[definition.Id];
        }
        public IEnumerable<Series> FindSeries(Series series)
        {
            return Series.Where(s => s.DefinitionId == series.DefinitionId && s.Id == series.Id);
        }

        private ILookup<string, Series> _DefinitionIdLookup;
        /// <summary>
        /// Built lazily on first use and reused afterwards.
        /// </summary>
        public ILookup<string, Series> DefinitionIdLookup => _DefinitionIdLookup ?? (_DefinitionIdLookup = this.Series.ToLookup(s => s.DefinitionId));

        #endregion

        #region Equality

        public override bool Equals(object other)
        {
            if (object.ReferenceEquals(this, other)) { return true; }
            if (other == null) { return false; }
            if (this.GetType() != other.GetType()) { return false; }

            return Equals((SeriesGroup)other);
        }
        public bool Equals(SeriesGroup other)
        {
            if (other == null) { return false; }

            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(this._Series, other._Series)) { return false; }

            return true;
        }
        public override int GetHashCode()
        {
            // The hash is computed from the constant 0 alone, so every group gets the same value;
            // it is cached after the first call.
            if (_hashCodeCache != null) { return _hashCodeCache.Value; }

            _hashCodeCache = HashCodeCreator.Create(
                0);

            return _hashCodeCache.Value;
        }
        [NonSerialized]
        private int? _hashCodeCache;

        #endregion
    }
}
