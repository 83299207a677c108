using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Core;

/// <summary>
/// Immutable container for annual daylight results. Results are keyed by series key, then metric,
/// and each array holds one SeriesResult per sample, indexed in the same order as Samples.
/// </summary>
[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class AnnualDaylightResultsData : IEquatable<AnnualDaylightResultsData>
{
    public AnnualDaylightResultsData(
        ImmutableArray<DaylightSample> samples,
        DefinitionGroup definitions,
        SeriesGroup series,
        ImmutableDictionary<string, ImmutableDictionary<Metric, ImmutableArray<SeriesResult>>> results
    )
    {
        _Samples = samples;
        _Definitions = definitions;
        _Series = series;
        _Results = results;
    }

    [DataMember(Name = "Samples")]
    private ImmutableArray<DaylightSample> _Samples;

    public ImmutableArray<DaylightSample> Samples
    {
        get { return _Samples; }
    }

    [DataMember(Name = "Definitions")]
    private DefinitionGroup _Definitions;

    public DefinitionGroup Definitions
    {
        get { return _Definitions; }
    }

    [DataMember(Name = "Series")]
    private SeriesGroup _Series;

    public SeriesGroup Series
    {
        get { return _Series; }
    }

    [DataMember(Name = "Results")]
    private ImmutableDictionary<string, ImmutableDictionary<Metric, ImmutableArray<SeriesResult>>> _Results;

    public ImmutableDictionary<string, ImmutableDictionary<Metric, ImmutableArray<SeriesResult>>> Results
    {
        get { return _Results; }
    }

    /// <summary>
    /// Determines whether a particular sample index has at least one non-zero value.
    /// </summary>
    private List<bool> _SampleIsValid;

    public List<bool> SampleIsValid
    {
        get
        {
            // Computed on first access and cached. A sample counts as valid when any series has a
            // non-zero illuminance value at that index. A sample whose values are all exactly zero
            // is treated as invalid, even if the zeros are real results.
            return _SampleIsValid ??= Enumerable.Range(0, Samples.Count())
                                                .Select(s =>
                                                        {
                                                            return GetResults(
                                                                       s,
                                                                       Metric.Illuminance
                                                                   )
                                                                  .SelectMany(r => r.Values)
                                                                  .Any(v => v != 0);
                                                        })
                                                .ToList();
        }
    }

    private Dictionary<DaylightSample, int> _SampleIndexLookup;

    /// <summary>
    /// Creates a dictionary of samples with valid results
    /// </summary>
    /// <remarks>
    /// <para>Keep in mind that this does not consider the possibility of actual zeroes resulting from the calculation.</para>
    /// <para>The behavior is the same as if we pre-filtered Results and Samples to only samples with non-zero results.</para>
    /// </remarks>
    public System.Collections.Generic.IReadOnlyDictionary<DaylightSample, int> SampleIndexLookup
    {
        get
        {
            // Only valid samples are included, so an all-zero sample is missing from the lookup.
            // Every lookup by DaylightSample then returns -1 for it, and the result is empty. The
            // values are indexes into the unfiltered Samples, so they stay usable against Results.
            return _SampleIndexLookup ??= Enumerable.Range(0, Samples.Count())
                                                    .Where(( //filter out samples 
                                                                   i => //where the series results are all zero 
                                                                   this.SampleIsValid[ //these are indexes in the original collections
                                                                       i
                                                                   ]
                                                           )
                                                          )
                                                    .ToDictionary( //map into a dictionary
                                                        i => this.Samples[i], //where the sample is the key
                                                        i => i //and the value is the index
                                                    );
        }
    }

    /// <summary>
    /// Returns results for a given series across the whole range of samples. 
    /// </summary>
    public ImmutableArray<SeriesResult> GetResults(
        Series series,
        Metric metric
    )
    {
        // Returns the default array when either the series key or the metric is absent, so callers
        // must allow for an uninitialized array.
        return Results.GetValueOrDefaultValrefen(series.DefinitionSeriesKey)
                      .GetValueOrDefaultValrefen(metric);
    }

    /// <summary>
    /// Returns results for a given metric at a given sample across all series. 
    /// </summary>
    public IEnumerable<SeriesResult> GetResults(
        DaylightSample sample,
        Metric metric
    )
    {
        // When the sample is absent or invalid, the lookup gives -1, which the index overload
        // turns into an empty sequence.
        return GetResults(
            this.SampleIndexLookup.GetValueOrDefaultValrefen(sample, -1),
            metric
        );
    }

    /// <summary>
    /// Returns results for a given metric at a given sample across all series. 
    /// </summary>
    public IEnumerable<SeriesResult> GetResults(
        int sampleIndex,
        Metric metric
    )
    {
        // Any index outside 0..Samples.Count-1 yields an empty sequence rather than throwing.
        // Inside the range, every series dictionary must hold the metric, or the indexer throws.
        return sampleIndex >= 0 && sampleIndex < Samples.Count()
                   ? Results.Values.Select(r => r[metric][sampleIndex])
                   : [];
    }

    /// <summary>
    /// Returns results for a given definition at a given sample across all series. 
    /// </summary>
    public IEnumerable<SeriesResult> GetResults(
        Definition definition,
        DaylightSample sample,
        Metric metric
    )
    {
        return GetResults(
            definition,
            this.SampleIndexLookup.GetValueOrDefaultValrefen(sample, -1),
            metric
        );
    }

    /// <summary>
    /// Returns results for a given definition at a given sample index across all series. 
    /// </summary>
    public IEnumerable<SeriesResult> GetResults(
        Definition definition,
        int sampleIndex,
        Metric metric
    )
    {
        // Series keys missing from Results are skipped. A definition Id missing from
        // DefinitionIdLookup still throws.
        return sampleIndex >= 0 && sampleIndex < Samples.Count()
            ? Series.DefinitionIdLookup[definition.Id]
                    .Select(s => s.DefinitionSeriesKey)
                    .Select(key => Results.GetValueOrDefaultValrefen(key))
                    .WhereNotNullValrefen()
                    .Select(dict => dict[metric][sampleIndex])
            : [];
    }

    /// <summary>
    /// Returns a two-dimensional array where row n is the nth sample with appropriate data output in the same order always.
    /// </summary>
    public double[,] Illuminance(Metric metric)
    {
        // There is one row per sample and one column per position, summed over all series. For
        // example, two series with 3 and 2 positions give 5 columns.
        var result = new double[
            Samples.Count(),
            Series.Series.Sum(s => s.Positions.Count())
        ];

        // seriesIndex is the running column index across all series, not the index within one
        // series. Each sample's Values is read at the position index i within the series.
        var seriesIndex = 0;
        foreach (var series in Series.Series)
        {
            var data = GetResults(series, metric);

            for (var i = 0;
                 i < series.Positions.Count();
                 i++
                )
            {
                for (var s = 0;
                     s < this.Samples.Length;
                     s++
                    )
                {
                    var illum = data[s].Values[i];
                    result[s, seriesIndex] = illum;
                }

                seriesIndex++;
            }
        }

        return result;
    }

    public IEnumerable<SeriesResult> GetResults(
        Series series
    )
    {
        var seriesDict = Results.GetValueOrDefaultValrefen(series.DefinitionSeriesKey);

        if (seriesDict == null)
        {
            return [];
        }

        return seriesDict.Values.SelectMany(r => r);
    }

    /// <summary>
    /// Returns results for all series at a given sample. 
    /// </summary>
    public IEnumerable<SeriesResult> GetResults(DaylightSample sample)
    {
        return GetResults(this.SampleIndexLookup.GetValueOrDefaultValrefen(sample, -1));
    }

    /// <summary>
    /// Returns results for all series at a given sample index. 
    /// </summary>
    public IEnumerable<SeriesResult> GetResults(int sampleIndex)
    {
        return sampleIndex >= 0 && sampleIndex < Samples.Count()
            ? Results.Values.SelectMany(r => r.Values.Select(a => a[sampleIndex]))
            : [];
    }

    /// <summary>
    /// The check succeeds only when every series has exactly one result per sample for the metric.
    /// This tests array lengths, not the individual values.
    /// </summary>
    public bool HasMetric(Metric metric)
    {
        // Shortcut a more laborious idea of individual metric checking
        foreach (var s in Series.Series)
        {
            if (
                GetResults(s, metric).IsDefault
                || GetResults(s, metric).Count()
                != this.Samples.Count()
            )
            {
                return false;
            }
        }

        return true;
    }

    /// <summary>
    /// Replaces the metric's result at one sample for every series, where results[i] goes to
    /// Series.Series[i]. The results list must be at least as long as the series list. If a series
    /// lacks the dictionary or the metric, the original instance is returned and the partial
    /// updates are discarded. An unknown or invalid sample also returns this unchanged.
    /// </summary>
    public AnnualDaylightResultsData WithResults(
        DaylightSample sample,
        Metric metric,
        IList<SeriesResult> results
    )
    {
        var resultDict = this.Results;

        var s = this.SampleIndexLookup.GetValueOrDefaultValrefen(sample, -1);

        if (s >= 0)
        {
            for (var i = 0;
                 i < this.Series.Series.Count();
                 i++
                )
            {
                var series = this.Series.Series[i];

                var seriesDict = resultDict.GetValueOrDefaultValrefen(
                    series.DefinitionSeriesKey
                );

                if (seriesDict.IsNullOrEmptyValrefen())
                {
                    return this;
                }

                if (!seriesDict.ContainsKey(metric))
                {
                    return this;
                }

                var dict = seriesDict[metric];
                dict = dict.SetItem(s, results[i]);

                seriesDict = seriesDict.SetItem(metric, dict);
                resultDict = resultDict.SetItem(series.DefinitionSeriesKey, seriesDict);
            }

            // A new instance is built, so the cached lookups and hash code are computed afresh
            // from the new results.
            return new(
                this.Samples,
                this.Definitions,
                this.Series,
                resultDict
            );
        }

        return this;
    }

    #region Equality

    public override bool Equals(object other)
    {
        if (ReferenceEquals(this, other))
        {
            return true;
        }

        if (other is null)
        {
            return false;
        }

        if (GetType() != other.GetType())
        {
            return false;
        }

        return Equals((AnnualDaylightResultsData)other);
    }

    public bool Equals(AnnualDaylightResultsData other)
    {
        if (other is null)
        {
            return false;
        }

        // Equality covers Results. The hash code below covers only Definitions and Series, so
        // equal objects still hash alike.
        var comparer = new MemberwiseSingleObjectComparer();

        if (!comparer.Equals(_Samples, other._Samples))
        {
            return false;
        }

        if (!comparer.Equals(_Definitions, other._Definitions))
        {
            return false;
        }

        if (!comparer.Equals(_Series, other._Series))
        {
            return false;
        }

        if (!comparer.Equals(_Results, other._Results))
        {
            return false;
        }

        return true;
    }

    /// <summary>
    /// The hash is cached on first use. This relies on the fields never changing after
    /// construction.
    /// </summary>
    private int? _hashCodeCache;

    public override int GetHashCode()
    {
        if (_hashCodeCache != null)
        {
            return (int)_hashCodeCache;
        }
        else
        {
            _hashCodeCache = HashCodeCreator.Create(
                _Definitions?.GetHashCode() ?? 0,
                _Series?.GetHashCode() ?? 0
            );
            return (int)_hashCodeCache;
        }
    }

    #endregion
}
