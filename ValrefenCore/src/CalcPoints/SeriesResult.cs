/*
 * Holds one immutable result for a calculation-point series: an array of values plus identifying
 * strings, a metric and a UTC timestamp, serialized through data-contract members. The
 * constructors chain down to the eight-argument one, which fills any unspecified ids with null and
 * the timestamp with the current UTC time. Every change is made on a copy produced by
 * ShallowCopyWith, which clears the cached hash so the copy computes its own.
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
    public partial class SeriesResult : IEquatable<SeriesResult>
    {
        [DataMember(Name = "Values")]
        private ImmutableArray<double> _Values;

        [DataMember(Name = "ResultId")]
        private string _ResultId;

        [DataMember(Name = "SeriesId")]
        private string _SeriesId;

        [DataMember(Name = "DefinitionId")]
        private string _DefinitionId;

        [DataMember(Name = "CalculationId")]
        private string _CalculationId;

        [DataMember(Name = "LayerId")]
        private string _LayerId;

        [DataMember(Name = "Metric")]
        private Metric _Metric;

        [DataMember(Name = "CalculatedUniversal")]
        private DateTime _CalculatedUniversal;

        /// <summary>
        /// Has no DataMember attribute, so it is not part of the data contract. No constructor sets
        /// it; only WithDefinitionName does.
        /// </summary>
        private string _DefinitionName;

        /// <summary>
        /// Filled lazily by GetHashCode; null means not yet computed.
        /// </summary>
        private int? _hashCodeCache;

        /// <summary>
        /// Constructor provided strictly for serialization
        /// </summary>
        private SeriesResult() : this(null, null, null, Metric.None) { }

        public SeriesResult(IEnumerable<double> values, string resultId, string seriesId, Metric metric)
            : this(values, resultId, seriesId, null, metric) { }

        public SeriesResult(IEnumerable<double> values, string resultId, string seriesId, string definitionId, Metric metric)
            : this(values, resultId, seriesId, definitionId, null, null, metric, DateTime.UtcNow) { }

        public SeriesResult(IEnumerable<double> values, string resultId, string seriesId, string definitionId, string calculationId, string layerId, Metric metric, DateTime calculatedUniversal)
        {
            // A null sequence becomes an empty array, so after this constructor Values is never a
            // default (uninitialized) ImmutableArray.
            _Values = (values ?? Enumerable.Empty<double>()).ToImmutableArray();
            _ResultId = resultId.EmptyIfNull();
            _SeriesId = seriesId.EmptyIfNull();
            _DefinitionId = definitionId.EmptyIfNull();
            _CalculationId = calculationId.EmptyIfNull();
            _LayerId = layerId.EmptyIfNull();
            _Metric = metric;
            _CalculatedUniversal = calculatedUniversal;
        }

        /// <summary>
        /// Shallow copies the instance and then applies the specified action to the copy before finally
        /// returning the copy.
        /// </summary>
        private SeriesResult ShallowCopyWith(Action<SeriesResult> action)
        {
            // MemberwiseClone copies field references, so the copy shares the value array and
            // strings; none of them can be mutated.
            SeriesResult copy = (SeriesResult)MemberwiseClone();
            // Cleared before the action runs because the action may change a field that feeds the
            // hash.
            copy._hashCodeCache = null;
            action(copy);
            return copy;
        }
    }
}
