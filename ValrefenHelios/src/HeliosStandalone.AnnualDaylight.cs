/*
 * Runs annual daylight calculations through the native Helios wrapper and turns the native results
 * into immutable per-series results. CreateAnnualDaylightMeters inserts one meter rectangle per
 * calc point, layer by layer, and CalculateAnnualDaylightResultsData then reads back one
 * sample-by-meter grid per layer. It splits each grid into exterior, direct and interreflected
 * SeriesResults, keyed by each series' DefinitionSeriesKey. CalculateAnnualDaylightVirtualMeter
 * fills the same result shape one weather sample at a time from ordinary calc point results. The
 * Create…SafeArray helpers pack managed vectors and sizes into native safe arrays, with one column
 * per point.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Diagnostics;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Helios.Helios;
using Valrefen.Licensing;
using Valrefen.UI;
using Valrefen.WeatherData;

namespace Valrefen.Helios;

public partial class HeliosStandalone
{
    /// <summary>
    /// Raises AnnualDaylightResultsCalculating, sets the progress state and starts the progress
    /// timer before any native work. The finally block undoes all of this, so
    /// AnnualDaylightResultsCalculated fires even when a step throws.
    /// </summary>
    private void CalculateAnnualDaylightResultsData()
    {
        try
        {
            AnnualDaylightResultsCalculating?.Invoke();
            AnnualDaylightMetersCalculating = true;
            Calculation.ProgressState = CalculationProgressState.CalcPointsCalculating;
            ProgressUpdateTimer.Start();
            var elementResults = new Dictionary<string, ImmutableDictionary<Metric, ImmutableArray<SeriesResult>>>();
            // There is one DaylightSample per weather record, and its position in this array is
            // the row index into every native result grid.
            var samples = AnnualWeatherData.Select((Valrefen.WeatherData.WeatherData w) => w.DaylightingSample).ToImmutableArray();
            List<Vector3> positions = AnnualDaylightCalcPointsSeries.Series.SelectMany((Series s) => s.Positions).ToList();
            Calculation.CalcPointsCount = positions.Count;
            // The total counts exterior values only: each point times each sample. For example,
            // 120 points and 8760 samples give 1,051,200.
            Calculation.CalcValuesCount = positions.Count * Enumerable.Count(samples);
            Calculation.CalcValuesCalculated = 0;
            // With meter layers enabled, every series is its own native layer. Otherwise all
            // series share layer 0, and its grid holds every series' meters side by side.
            int layerCount = Daylighting.AnnualDaylightMeterLayersEnabled ? AnnualDaylightCalcPointsSeries.Series.Length : 1;
            double ExteriorIlluminance = 0.0;
            double FiberOpticIlluminance = 0.0;
            for (int i = 0; i <= layerCount - 1; i++)
            {
                // The grids are sized from the meter count the wrapper reports for this layer, not
                // from the managed position count. Rows are samples and columns are meters.
                int meterCount = Helios.HeliosWrapper.AnnualDaylightMeterCount(i);
                var indicesArray = CreateIndicesSafeArray(meterCount);
                IntPtr exteriorArray = CreateValuesSafeArray(Enumerable.Count(samples), meterCount);
                IntPtr fiberOpticArray = CreateValuesSafeArray(Enumerable.Count(samples), meterCount);
                // The wait runs only when the native call returns true. In either case, the arrays
                // are converted and read afterwards.
                if (Helios.HeliosWrapper.CalculateAnnualDaylightIlluminance(i, indicesArray, ref exteriorArray, ref fiberOpticArray))
                {
                    WaitForAnnualDaylightCalcPointsCalculationToComplete(Enumerable.Count(samples), i);
                }
                // One timestamp is taken per layer, so every SeriesResult built from this layer
                // carries the same time.
                DateTime utcNow = DateTime.UtcNow;
                HeliosSafeArray.ConvertToManagedArrayInteger1d(indicesArray);
                double[,] exteriorValues = HeliosSafeArray.ConvertToManagedArrayDouble2d(exteriorArray);
                double[,] fiberOpticValues = HeliosSafeArray.ConvertToManagedArrayDouble2d(fiberOpticArray);
                var debugSamples = new HashSet<DaylightSample>();
                if (Debugger.IsAttached)
                {
                    debugSamples.Add(new DaylightSample(1u, 17u, 16u, 30u));
                    debugSamples.Add(new DaylightSample(2u, 28u, 17u, 30u));
                }
                bool isDebugSample = false;
                var invalidSampleIndices = new HashSet<int>();
                int positionOffset = 0;
                // With layers enabled, the series loop covers only series i, matching layer i.
                // Otherwise i is 0 and the loop walks every series through the single shared grid.
                int lastSeriesIndex = ((!Daylighting.AnnualDaylightMeterLayersEnabled) ? (AnnualDaylightCalcPointsSeries.Series.Length - 1) : i);
                // positionOffset is the first grid column of the current series. For example, if
                // series A has 3 positions and B has 2, A reads columns 0–2 and B reads columns
                // 3–4. This relies on meters having been inserted in series order, then position
                // order.
                for (int j = i; j <= lastSeriesIndex; j++)
                {
                    Series series = AnnualDaylightCalcPointsSeries.Series[j];
                    var exteriorResults = new List<SeriesResult>(Enumerable.Count(samples));
                    var fiberOpticResults = new List<SeriesResult>(Enumerable.Count(samples));
                    var interiorResults = new List<SeriesResult>(Enumerable.Count(samples));
                    for (int k = 0; k <= Enumerable.Count(samples) - 1; k++)
                    {
                        DaylightSample daylightSample = samples[k];
                        // The debug path is only active with a debugger attached and only for
                        // samples in debugSamples. It re-queries the weather record and
                        // single-meter values, and it does not change the stored results.
                        isDebugSample = Debugger.IsAttached && debugSamples.Contains(daylightSample);
                        if (isDebugSample)
                        {
                            GetAnnualDaylightWeatherDataRecord(k);
                        }
                        var exteriorIlluminances = new List<double>(Enumerable.Count(series.Positions));
                        var fiberOpticIlluminances = new List<double>(Enumerable.Count(series.Positions));
                        var interiorIlluminances = new List<double>(Enumerable.Count(series.Positions));
                        for (int l = 0; l <= Enumerable.Count(series.Positions) - 1; l++)
                        {
                            int meterIndex = l + positionOffset;
                            double exterior = exteriorValues[k, meterIndex];
                            // A non-finite value only records the sample index in
                            // invalidSampleIndices. The value itself is still stored unchanged.
                            if (!exterior.IsFiniteNumber())
                            {
                                invalidSampleIndices.Add(k);
                            }
                            double fiberOptic = fiberOpticValues[k, meterIndex];
                            if (!fiberOptic.IsFiniteNumber())
                            {
                                invalidSampleIndices.Add(k);
                            }
                            // Interior (interreflected) illuminance is derived rather than
                            // returned by the native call. For example, 500 exterior minus 320
                            // direct gives 180.
                            double interior = exterior - fiberOptic;
                            if (isDebugSample && meterIndex < 4)
                            {
                                // This overload asks for one meter's values at one sample. It
                                // writes into the shared ExteriorIlluminance and
                                // FiberOpticIlluminance locals, and only for the first four
                                // meters.
                                Helios.HeliosWrapper.CalculateAnnualDaylightIlluminance(meterIndex, 0, k, ref ExteriorIlluminance, ref FiberOpticIlluminance);
                            }
                            exteriorIlluminances.Add(exterior);
                            fiberOpticIlluminances.Add(fiberOptic);
                            interiorIlluminances.Add(interior);
                        }
                        // The three results differ only in values and metric: exterior is
                        // Illuminance, fiber optic is DirectIlluminance, and the difference is
                        // InterreflectedIlluminance. All three use the sample's string form as
                        // their label.
                        SeriesResult exteriorResult = new SeriesResult(exteriorIlluminances, daylightSample.ToString(), series.Id, series.DefinitionId, CalculationId, CalcPointsLayerId, Metric.Illuminance, utcNow);
                        SeriesResult fiberOpticResult = new SeriesResult(fiberOpticIlluminances, daylightSample.ToString(), series.Id, series.DefinitionId, CalculationId, CalcPointsLayerId, Metric.DirectIlluminance, utcNow);
                        SeriesResult interiorResult = new SeriesResult(interiorIlluminances, daylightSample.ToString(), series.Id, series.DefinitionId, CalculationId, CalcPointsLayerId, Metric.InterreflectedIlluminance, utcNow);
                        exteriorResults.Add(exteriorResult);
                        fiberOpticResults.Add(fiberOpticResult);
                        interiorResults.Add(interiorResult);
                    }
                    // The offset advances only after all samples of this series are read, so the
                    // next series starts at the column just past this one.
                    positionOffset += Enumerable.Count(series.Positions);
                    var metricResults = new Dictionary<Metric, ImmutableArray<SeriesResult>>
                    {
                        [Metric.Illuminance] = exteriorResults.ToImmutableArray(),
                        [Metric.DirectIlluminance] = fiberOpticResults.ToImmutableArray(),
                        [Metric.InterreflectedIlluminance] = interiorResults.ToImmutableArray()
                    };
                    // Results are keyed by DefinitionSeriesKey. A repeated key overwrites the
                    // earlier entry rather than throwing.
                    elementResults[series.DefinitionSeriesKey] = metricResults.ToImmutableDictionary();
                }
                // Progress is recomputed from every result built so far, counting only Illuminance
                // values. After each layer it therefore equals points done times samples.
                Calculation.CalcValuesCalculated = elementResults.Values.SelectMany((ImmutableDictionary<Metric, ImmutableArray<SeriesResult>> seriesResults) => seriesResults.Values.SelectMany((ImmutableArray<SeriesResult> r) => r))
                    .Where((SeriesResult r) => r.Metric == Metric.Illuminance)
                    .Sum((SeriesResult r) => Enumerable.Count(r.Values));
                Enumerable.Select(invalidSampleIndices, (int s) => samples[s]).ForEachValrefen(delegate (DaylightSample sample)
                {
                });
                // The native arrays are released only after their contents have been copied into
                // managed arrays above.
                HeliosSafeArray.DestroySafeArray(indicesArray);
                HeliosSafeArray.DestroySafeArray(exteriorArray);
                HeliosSafeArray.DestroySafeArray(fiberOpticArray);
                // Cancellation is checked once per layer, after that layer is fully processed and
                // freed. Results already gathered are then discarded below.
                if (Calculation.CalcPointsCanceled)
                {
                    break;
                }
            }
            if (!Calculation.CalcPointsCanceled)
            {
                AnnualDaylightElementMeterResults = new AnnualDaylightResultsData(samples, AnnualDaylightCalcPointsDefinitions, AnnualDaylightCalcPointsSeries, elementResults.ToImmutableDictionary());
            }
            else
            {
                AnnualDaylightElementMeterResults = null;
            }
        }
        finally
        {
            Calculation.ProgressState = CalculationProgressState.CalcPointsUpdating;
            AnnualDaylightMetersCalculating = false;
            AnnualDaylightResultsCalculated?.Invoke();
        }
    }

    /// <summary>
    /// Fills one sample's slot of the virtual meter results on demand, reusing ordinary calc point
    /// results for that moment. Samples that are null, or not found in the lookup, are ignored.
    /// </summary>
    public void CalculateAnnualDaylightVirtualMeter(DaylightSample sample)
    {
        if (sample == null)
        {
            return;
        }
        // On first use, every series gets a null SeriesResult for each sample under Illuminance
        // and DirectIlluminance. A null slot marks a sample that has not been calculated yet.
        if (AnnualDaylightVirtualMeterResults == null)
        {
            var samples = AnnualWeatherData.Select((Valrefen.WeatherData.WeatherData w) => w.DaylightingSample).ToImmutableArray();
            var elementResults = new Dictionary<string, ImmutableDictionary<Metric, ImmutableArray<SeriesResult>>>();
            var seriesArray = AnnualDaylightCalcPointsSeries.Series;
            foreach (Series series in seriesArray)
            {
                var emptyResults = new SeriesResult[Enumerable.Count(samples)];
                var metricResults = new Dictionary<Metric, ImmutableArray<SeriesResult>>
                {
                    [Metric.Illuminance] = emptyResults.ToImmutableArray(),
                    [Metric.DirectIlluminance] = emptyResults.ToImmutableArray()
                };
                elementResults[series.DefinitionSeriesKey] = metricResults.ToImmutableDictionary();
            }
            AnnualDaylightVirtualMeterResults = new AnnualDaylightResultsData(samples, AnnualDaylightCalcPointsDefinitions, AnnualDaylightCalcPointsSeries, elementResults.ToImmutableDictionary());
        }
        // -1 means the sample is not among the annual weather samples, and the guard below then
        // skips all work.
        int index = AnnualDaylightVirtualMeterResults.SampleIndexLookup.GetValueOrDefaultValrefen(sample, -1);
        // A calculation runs only if at least one series still has a null Illuminance slot at this
        // sample. Once every series is filled, repeated calls do nothing.
        if (index >= 0 && !AnnualDaylightVirtualMeterResults.Results.All((KeyValuePair<string, ImmutableDictionary<Metric, ImmutableArray<SeriesResult>>> r) => r.Value[Metric.Illuminance][index] != null))
        {
            // The calc point calculation runs for whatever state is current. Its results are read
            // back through CalcPointsResults, and the progress state is then forced to Complete.
            CalculateCalcPoints();
            Calculation.ProgressState = CalculationProgressState.Complete;
            // If no calc point results exist, the slots stay null, so a later call for the same
            // sample tries again.
            if (CalcPointsResults != null)
            {
                var exteriorResults = new List<SeriesResult>(Enumerable.Count(AnnualDaylightCalcPointsSeries.Series));
                var fiberOpticResults = new List<SeriesResult>(Enumerable.Count(AnnualDaylightCalcPointsSeries.Series));
                for (int j = 0; j <= Enumerable.Count(AnnualDaylightCalcPointsSeries.Series) - 1; j++)
                {
                    Series series = AnnualDaylightCalcPointsSeries.Series[j];
                    // Each series contributes one result per metric in series order, and this list
                    // order matches the order WithResults receives.
                    SeriesResult exteriorResult = CalcPointsResults.FindResults(series).SingleOrDefaultIfMultiple((SeriesResult r) => r.Metric == Metric.Illuminance);
                    SeriesResult fiberOpticResult = CalcPointsResults.FindResults(series).SingleOrDefaultIfMultiple((SeriesResult r) => r.Metric == Metric.DirectIlluminance);
                    exteriorResults.Add(exteriorResult);
                    fiberOpticResults.Add(fiberOpticResult);
                }
                // The result data is replaced by the returned value rather than updated in place,
                // once per metric.
                AnnualDaylightVirtualMeterResults = AnnualDaylightVirtualMeterResults.WithResults(sample, Metric.Illuminance, exteriorResults);
                AnnualDaylightVirtualMeterResults = AnnualDaylightVirtualMeterResults.WithResults(sample, Metric.DirectIlluminance, fiberOpticResults);
            }
        }
    }

    private IntPtr CreatePositionsSafeArray(Series series)
    {
        // Positions are moved by Environment.Transform before packing. series.CalcPointsCount
        // fixes the column count, rather than the number of positions.
        return CreatePositionsSafeArray(series.Positions.Transform(Environment.Transform), series.CalcPointsCount);
    }

    private IntPtr CreatePositionsSafeArray(IEnumerable<Vector3> positions, int count = -1)
    {
        // A non-negative count overrides the enumerated length. The default of -1 means "use all
        // positions".
        int pointCount = ((count >= 0) ? count : Enumerable.Count(positions));
        // Row 0 holds X, row 1 holds Y and row 2 holds Z, with one column per point. For example,
        // two points give a 3×2 array.
        var values = new double[3, pointCount];
        for (int i = 0; i <= pointCount - 1; i++)
        {
            Vector3 position = Enumerable.ElementAtOrDefault(positions, i);
            values[0, i] = position.X;
            values[1, i] = position.Y;
            values[2, i] = position.Z;
        }
        return HeliosSafeArray.ConvertToSafeArray(values);
    }

    private IntPtr CreateDirectionsSafeArray(Series series, bool TwoDimensional = false)
    {
        // Directions go through Environment.Transform with the given flags and are then packed
        // like positions, using CalcPointsCount as the column count.
        return CreateDirectionsSafeArray(series.Directions().Transform(Environment.Transform, true, false), series.CalcPointsCount, TwoDimensional);
    }

    private IntPtr CreateDirectionsSafeArray(IEnumerable<Vector3> directions, int count = -1, bool TwoDimensional = false)
    {
        int pointCount = ((count >= 0) ? count : Enumerable.Count(directions));
        // In TwoDimensional mode only the X and Y rows exist, and Z is dropped. Otherwise the
        // layout matches the position arrays.
        var values = new double[(!TwoDimensional) ? 3 : 2, pointCount];
        for (int i = 0; i <= pointCount - 1; i++)
        {
            Vector3 direction = Enumerable.ElementAtOrDefault(directions, i);
            values[0, i] = direction.X;
            values[1, i] = direction.Y;
            if (!TwoDimensional)
            {
                values[2, i] = direction.Z;
            }
        }
        return HeliosSafeArray.ConvertToSafeArray(values);
    }

    private IntPtr CreateValuesSafeArray(int count)
    {
        // Creates an empty native double array of the given length, with no values copied in.
        return HeliosSafeArray.CreateEmptySafeArray<double>(count);
    }

    private IntPtr CreateValuesSafeArray(int count1, int count2)
    {
        // The two-dimensional form is used for the annual grids, with samples as the first size
        // and meters as the second.
        return HeliosSafeArray.CreateEmptySafeArray<double>(count1, count2);
    }

    private IntPtr CreateIndicesSafeArray(int count)
    {
        // Gives the native side an int array of the given length to write meter indices into.
        return HeliosSafeArray.CreateEmptySafeArray<int>(count);
    }

    /// <summary>
    /// Splits one series into resolution series. Series i takes the i-th measurement direction of
    /// every point. For example, with resolution 4, series 0 holds each point's first direction.
    /// </summary>
    private IReadOnlyList<Series> CreateCylindricalIlluminanceSeries(Series series, int resolution)
    {
        IEnumerable<IEnumerable<Vector3>> measurementDirections = series.Directions().MeasurementDirections();
        var result = new List<Series>();
        for (int i = 0; i <= resolution - 1; i++)
        {
            // The loop value is copied to a local so the lambda reads a fixed index for this
            // iteration.
            int index = i;
            IEnumerable<Vector3> directions = measurementDirections.Select((IEnumerable<Vector3> x) => Enumerable.ElementAtOrDefault(x, index));
            result.Add(series.WithDirections(directions.ToImmutableArray()));
        }
        return result;
    }

    private IEnumerable<IntPtr> CreateCylindricalIlluminanceDirectionsSafeArray(IEnumerable<Vector3> normalDirections, int resolution)
    {
        // The arrays have a fourth row and one extra point and step slot. These are never written
        // below, so they stay 0.0.
        double[,,] rotatedDirections = new double[4, Enumerable.Count(normalDirections) + 1, resolution + 1];
        // A full turn is split evenly. For example, resolution 4 gives steps of π/2, which are
        // rotations of 0°, 90°, 180° and 270°.
        double angleStep = (Math.PI * 2.0) / (double)resolution;
        for (int i = 0; i <= Enumerable.Count(normalDirections) - 1; i++)
        {
            Vector3 normal = Enumerable.ElementAtOrDefault(normalDirections, i);
            Vector3 perpendicular = normal.CreatePerpendicularVector();
            for (int j = 0; j <= resolution - 1; j++)
            {
                // Each step rotates the same perpendicular vector about the point's normal through
                // the origin. The rotated directions stay at right angles to the normal and spread
                // evenly around it.
                Transform3 rotation = Transform3.CreateRotation(Vector3.Origin, normal, angleStep * (double)j);
                Vector3 rotated = perpendicular.Transform(rotation);
                rotatedDirections[0, i, j] = rotated.X;
                rotatedDirections[1, i, j] = rotated.Y;
                rotatedDirections[2, i, j] = rotated.Z;
            }
        }
        var result = new List<IntPtr>();
        // This regroups the data by rotation step, giving one native array per step with one
        // column per point. Nothing is released here.
        for (int k = 0; k <= resolution - 1; k++)
        {
            var values = new double[4, Enumerable.Count(normalDirections) + 1];
            for (int l = 0; l <= Enumerable.Count(normalDirections) - 1; l++)
            {
                values[0, l] = rotatedDirections[0, l, k];
                values[1, l] = rotatedDirections[1, l, k];
                values[2, l] = rotatedDirections[2, l, k];
            }
            result.Add(HeliosSafeArray.ConvertToSafeArray(values));
        }
        return result;
    }

    /// <summary>
    /// Inserts one rectangular meter per calc point into the wrapper, series by series and point by
    /// point. The results loop assumes this column order. The method returns true on every path
    /// that does not throw.
    /// </summary>
    private bool CreateAnnualDaylightMeters()
    {
        AnnualDaylightMetersCreating?.Invoke();
        int Count = 0;
        int firstSeriesIndex = 0;
        int lastSeriesIndex = AnnualDaylightCalcPointsSeries.Series.Length - 1;
        for (int i = firstSeriesIndex; i <= lastSeriesIndex; i++)
        {
            Series series = AnnualDaylightCalcPointsSeries.Series[i];
            SimpleDefinition simpleDefinition = CalcPointsDefinitions.FindDefinition(series.DefinitionId) as SimpleDefinition;
            // When the definition is missing or is not a SimpleDefinition, the null string makes
            // Convert.ToBoolean return false. A present parameter must parse as a boolean.
            bool firstSensorOnly = Convert.ToBoolean(simpleDefinition?.CalculationParameters.GetValueOrDefault(CalculationParameter.FirstSensorOnly, "False"));
            Vector2 daylightMeterSize = GetDaylightMeterSize(simpleDefinition, series, Daylighting);
            // The layer index follows the same rule as the results loop: one layer per series when
            // layers are enabled, otherwise everything goes to layer 0.
            int layerIndex = (Daylighting.AnnualDaylightMeterLayersEnabled ? i : 0);
            for (int j = 0; j <= Enumerable.Count(series.Positions) - 1; j++)
            {
                Vector3 position = series.Positions[j];
                // A point without a direction faces +Z, and a point without an orientation is
                // aligned to +X.
                Vector3 direction = series.Directions(j) ?? Vector3.UnitZ;
                Vector3 orientation = series.Orientations(j) ?? Vector3.UnitX;
                // The meter is pushed out along its unit direction by ExitanceMeterOffsetDistance,
                // so it sits off the point rather than on it.
                position += direction.Unit() * ExitanceMeterOffsetDistance;
                Polygon3 polygon = Polygon3.CreateRectangle(daylightMeterSize.X, daylightMeterSize.Y, position, direction, orientation);
                IntPtr nodesArray = IntPtr.Zero;
                try
                {
                    // The rectangle's corner nodes are packed as a 3×N position array without
                    // Environment.Transform, unlike the series overload.
                    nodesArray = CreatePositionsSafeArray(polygon.Nodes);
                    Vector3 PerimeterControlPoint = null;
                    Vector3 Origin = null;
                    Helios.HeliosWrapper.InsertAnnualDaylightMeter(layerIndex, nodesArray, true, firstSensorOnly, ref Count, ref PerimeterControlPoint, ref Origin);
                }
                finally
                {
                    // The node array is released even if the insert throws. DestroySafeArray is
                    // reached with IntPtr.Zero if packing failed.
                    HeliosSafeArray.DestroySafeArray(nodesArray);
                }
            }
        }
        return true;
    }
}
