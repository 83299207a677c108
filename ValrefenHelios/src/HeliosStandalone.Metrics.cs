/*
 * Computes per-series lighting metric results for a definition by walking a fixed metric order and
 * dispatching each requested, allowed metric to its calculation method. Results for one series are
 * collected in a list, and later metrics look in that list for what they need: exitance for
 * diffuse luminance, illuminance for daylight factor and the cylindrical ratio. When a needed
 * result is absent, they compute it afresh. Illuminance and glare rating each pick either a
 * per-point Helios wrapper loop or a multi-threaded call over native safe arrays that is awaited.
 * A cancel of calculation points makes these methods return null rather than partial values.
 * Finished results are stamped with the definition, calculation and layer ids and one shared UTC
 * time.
 */
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace Valrefen.Helios
{
    public partial class HeliosStandalone
    {
        /// <summary>
        /// Each series gets its own result list, which is passed to every metric calculation as
        /// previousResults, so a metric computed earlier in MetricCalculationOrder can be reused by
        /// a later one for the same series but never across series.
        /// </summary>
        private List<SeriesResult> CalculateDefinition(Definition definition, IEnumerable<Series> definitionSeries)
        {
            List<SeriesResult> calculatedResults = new List<SeriesResult>();

            foreach (Series seriesItem in definitionSeries)
            {
                List<SeriesResult> seriesSpecificResults = new List<SeriesResult>();
                foreach (Metric metric in MetricCalculationOrder())
                {
                    // A metric is computed only when its flag is set in the series' Metrics and no
                    // result with that metric is already in the list, so the same metric is not
                    // calculated twice for one series.
                    if (seriesItem.Metrics.HasFlag(metric) && !seriesSpecificResults.Any(r => r.Metric == metric))
                    {
                        var metricResults = CalculateSeriesMetric(seriesItem, metric, definition.CalculationParameters, seriesSpecificResults);
                        // One metric can yield several results (illuminance yields total, direct
                        // and interreflected) or none, when it is not allowed or a calculation was
                        // canceled.
                        seriesSpecificResults.AddValrefen(metricResults.WhereNotNullValrefen());
                    }
                }

                calculatedResults.AddValrefen(seriesSpecificResults);
            }
            // The timestamp is taken once, after every series has been calculated, so all results
            // of this definition carry the same calculated time.
            var calculated = DateTime.UtcNow;

            // Each With call's return value is assigned back to result, so the four stamps
            // accumulate on the value that is returned from the lambda.
            calculatedResults = calculatedResults.Select(result =>
            {
                result = result.WithDefinitionId(definition.Id);
                result = result.WithCalculationId(CalculationId);
                result = result.WithLayerId(CalcPointsLayerId);
                result = result.WithCalculatedUniversal(calculated);
                return result;
            }).ToList();

            return calculatedResults;
        }

        /// <summary>
        /// Returns an empty list when CalculateMetricAllowed refuses the metric. Cases that may
        /// produce several results add them through EmptyIfNullValrefen, while single-result cases
        /// add whatever their method returns.
        /// </summary>
        private List<SeriesResult> CalculateSeriesMetric(Series series, Metric metric, IImmutableDictionary<CalculationParameter, string> parameters, IReadOnlyList<SeriesResult> previousResults)
        {
            List<SeriesResult> results = new List<SeriesResult>();

            if (CalculateMetricAllowed(metric))
            {
                switch (metric)
                {
                    case Metric.Illuminance:
                    {
                        results.AddValrefen(CalculateIlluminance(series, parameters).EmptyIfNullValrefen());
                        break;
                    }

                    case Metric.Exitance:
                    {
                        results.Add(CalculateExitance(series));
                        break;
                    }

                    case Metric.LuminanceDiffuse:
                    {
                        // Exitance comes before LuminanceDiffuse in the calculation order, so it
                        // is found here when the series also requested it. Otherwise it is null
                        // and CalculateLuminanceDiffuse computes exitance itself.
                        var exitance = previousResults.Where(result => result.Metric == Metric.Exitance).FirstOrDefault();
                        results.Add(CalculateLuminanceDiffuse(series, exitance));
                        break;
                    }

                    case Metric.UnifiedGlareRating:
                    {
                        results.Add(CalculateUnifiedGlareRating(series));
                        break;
                    }

                    case Metric.DaylightFactor:
                    {
                        // Look for a previous horizontal illuminance result
                        var horizontalIlluminanceResult = previousResults.Where(result => result.Metric == Metric.Illuminance).SingleOrDefaultIfMultiple();
                        // If no suitable previous results then we need to calculate this metric directly
                        if (horizontalIlluminanceResult is null)
                        {
                            // The fallback runs a full illuminance calculation but keeps only the
                            // total Illuminance entry. Its direct and interreflected entries are
                            // not added to this series' results.
                            horizontalIlluminanceResult = CalculateIlluminance(series, parameters)?.Where(result => result.Metric == Metric.Illuminance).SingleOrDefaultIfMultiple();
                            // A canceled illuminance run gives no daylight factor either.
                            if (horizontalIlluminanceResult is null)
                                break;
                        }

                        results.Add(CalculateDaylightFactor(series, horizontalIlluminanceResult, parameters));
                        break;
                    }

                    case Metric.PhotosyntheticPhotonFluxDensity:
                    {
                        results.AddValrefen(CalculatePhotosyntheticPhotonFluxDensity(series, parameters).EmptyIfNullValrefen());
                        break;
                    }

                    case Metric.CylindricalIlluminance:
                    {
                        // Cylindrical illuminance always uses the shared CylindricalResolution as
                        // its number of sub-series.
                        results.Add(CalculateCylindricalIlluminance(series, CylindricalIlluminanceUtilities.CylindricalResolution, parameters));
                        break;
                    }

                    case Metric.CylindricalIlluminanceToIlluminance:
                    {
                        // Both lookups can be null when the series did not request those metrics;
                        // the ratio method then computes whichever is missing.
                        var cylindricalIlluminance = previousResults.Where(result => result.Metric is Metric.CylindricalIlluminance).FirstOrDefault();
                        var horizontalIlluminance = previousResults.Where(result => result.Metric is Metric.Illuminance).FirstOrDefault();
                        results.Add(CalculateCylindricalIlluminanceToIlluminance(series, cylindricalIlluminance, horizontalIlluminance, parameters));
                        break;
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// The order is what makes reuse work: Illuminance first, for DaylightFactor and the ratio;
        /// Exitance before LuminanceDiffuse; CylindricalIlluminance before its ratio. When
        /// daylighting and annual daylighting are both enabled, only Illuminance is produced.
        /// </summary>
        private IEnumerable<Metric> MetricCalculationOrder()
        {
            yield return Metric.Illuminance;
            if (!Daylighting.DaylightEnabled || !Daylighting.AnnualDaylightEnabled)
            {
                yield return Metric.Exitance;
                yield return Metric.LuminanceDiffuse;
                yield return Metric.UnifiedGlareRating;
                yield return Metric.DaylightFactor;
                yield return Metric.PhotosyntheticPhotonFluxDensity;
                yield return Metric.CylindricalIlluminance;
                yield return Metric.CylindricalIlluminanceToIlluminance;
            }
        }

        /// <summary>
        /// In a direct-only environment, only Illuminance passes. Otherwise, glare rating needs
        /// daylight off and no horticulture, and PPFD needs horticulture. Every other metric needs
        /// horticulture off. For example, in a horticulture environment Illuminance falls through
        /// to the final return and is refused, while PPFD is allowed.
        /// </summary>
        private bool CalculateMetricAllowed(Metric metric)
        {
            if (DirectOnlyEnviornment)
            {
                return metric == Metric.Illuminance;
            }

            switch (metric)
            {
                case Metric.UnifiedGlareRating:
                {
                    return !Daylighting.DaylightEnabled && !HorticultureEnviornment;
                }

                case Metric.DaylightFactor:
                {
                    // This setting bypasses the sky and daylight checks entirely, so daylight
                    // factor is allowed in any environment that is not direct-only.
                    if (Radiosity.IgnoreDaylightFactorConventions)
                    {
                        return true;
                    }
                    else if (Daylighting.DaylightEnabled && (!Daylighting.ElectricEnabled))
                    {
                        var condition = Daylighting.GeneralSkyCondition;
                        switch (condition)
                        {
                            case HR_DaylightSkyCondition.Overcast:
                            case HR_DaylightSkyCondition.CieGeneralSky03:
                            case HR_DaylightSkyCondition.CieGeneralSky04:
                            case HR_DaylightSkyCondition.CieGeneralSky05:
                            case HR_DaylightSkyCondition.CieGeneralSky06:
                            case HR_DaylightSkyCondition.CieGeneralSky07:
                                return true; // Allowed for CIE overcast skyes only.
                        }
                    }

                    // Reached when daylight is off, electric lighting is also enabled, or the sky
                    // condition is not one of the listed cases.
                    return false; // All other skies combined.
                }

                case Metric.PhotosyntheticPhotonFluxDensity:
                {
                    return HorticultureEnviornment;
                }
            }
            return !HorticultureEnviornment;
        }

        /// <summary>
        /// Uses the plain illuminance metric triple. PPFD calls the same overload with its own
        /// triple.
        /// </summary>
        private IReadOnlyList<SeriesResult> CalculateIlluminance(Series series, IReadOnlyDictionary<CalculationParameter, string> parameters)
        {
            return CalculateIlluminance(series, parameters, Metric.Illuminance, Metric.DirectIlluminance, Metric.InterreflectedIlluminance);
        }

        private IReadOnlyList<SeriesResult> CalculateIlluminance(Series series, IReadOnlyDictionary<CalculationParameter, string> parameters, Metric totalMetric, Metric directMetric, Metric interreflectedMetric)
        {
            // The DaylightExterior parameter falls back to "False" when absent.
            // Conversions.ToBoolean parses strings such as "True" or "False" and throws on text it
            // cannot convert. The interior flag passed on is its negation.
            bool daylightExterior = Conversions.ToBoolean(parameters.GetValueOrDefaultValrefen(CalculationParameter.DaylightExterior, "False"));
            // The same inputs and metric labels go to either path, and both return three results
            // in the order total, direct, interreflected.
            if (CalculateCalcPointsMultiThreaded)
            {
                return CalculateIlluminanceMultiThreaded(series, daylightExterior, totalMetric, directMetric, interreflectedMetric);
            }
            else
            {
                return CalculateIlluminanceSingleThreaded(series, daylightExterior, totalMetric, directMetric, interreflectedMetric);
            }
        }

        /// <summary>
        /// Each point's position and direction are transformed by Environment.Transform before the
        /// wrapper call. The call returns the total value and writes the direct value through the
        /// ref argument. Interreflected is derived per index as total minus direct; for example, a
        /// total of 500 and a direct of 320 give 180.
        /// </summary>
        private IReadOnlyList<SeriesResult> CalculateIlluminanceSingleThreaded(Series series, bool daylightExterior, Metric totalMetric, Metric directMetric, Metric interreflectedMetric)
        {
            List<double> totalValues = new List<double>(series.CalcPointsCount);
            List<double> directValues = new List<double>(series.CalcPointsCount);

            double calcValue;
            // A ref argument must be definitely assigned in C#, hence the initial zero; each call
            // overwrites it.
            double directValue = 0;

            for (int pointIndex = 0, loopTo = series.CalcPointsCount - 1; pointIndex <= loopTo; pointIndex++)
            {
                Vector3 position = series.Positions[pointIndex].Transform(this.Environment.Transform);
                Vector3 direction = series.Directions(pointIndex).Transform(this.Environment.Transform, true, false);

                calcValue = Helios.HeliosWrapper.CalculateIlluminance(position, direction, ref directValue, interior: !daylightExterior);
                totalValues.Add(calcValue);
                directValues.Add(directValue);

                // Progress is reported one point at a time, before the cancel check, so even a
                // cancel seen after the last point returns null.
                CalcValuesCalculated(1, true);

                if (Calculation.CalcPointsCanceled)
                {
                    // A cancel returns null instead of a partial list; callers add nothing for
                    // it.
                    return null;
                }
            }

            var totalResult = new SeriesResult(totalValues, totalMetric.ToString(), series.Id, totalMetric);
            var directResult = new SeriesResult(directValues, directMetric.ToString(), series.Id, directMetric);
            var interreflectedResult = new SeriesResult(totalValues.Select((v, i) => v - directValues[i]), interreflectedMetric.ToString(), series.Id, interreflectedMetric);

            return new[] { totalResult, directResult, interreflectedResult };
        }

        /// <summary>
        /// Positions, directions and two output arrays are handed to one wrapper call. When that
        /// call returns true, the method waits for all points and then checks for a cancel. When it
        /// returns false, neither the wait nor the check runs, and the output arrays are read as
        /// they stand.
        /// </summary>
        private IReadOnlyList<SeriesResult> CalculateIlluminanceMultiThreaded(Series series, bool daylightExterior, Metric totalMetric, Metric directMetric, Metric interreflectedMetric)
        {
            // The handles start as default so the finally block has a value to pass for each one,
            // even when an earlier creation throws.
            IntPtr pPositions = default;
            IntPtr pDirections = default;
            IntPtr pIlluminance = default;
            IntPtr pDirect = default;

            try
            {
                pPositions = CreatePositionsSafeArray(series);
                pDirections = CreateDirectionsSafeArray(series, false);
                pIlluminance = CreateValuesSafeArray(series.CalcPointsCount);
                pDirect = CreateValuesSafeArray(series.CalcPointsCount);

                if (Helios.HeliosWrapper.CalculateIlluminance(pPositions, pDirections, pIlluminance, pDirect, interior: !daylightExterior))
                {
                    WaitForMultithreadedCalcPointsCalculationToComplete(series.CalcPointsCount, totalMetric);

                    if (Calculation.CalcPointsCanceled)
                    {
                        return null;
                    }
                }
                // The arrays are read only after the wait, so they hold the finished values.
                var total = HeliosSafeArray.ConvertToManagedArrayDouble1d(pIlluminance);
                var directValues = HeliosSafeArray.ConvertToManagedArrayDouble1d(pDirect);
                var totalResult = new SeriesResult(total, totalMetric.ToString(), series.Id, totalMetric);
                var directResult = new SeriesResult(directValues, directMetric.ToString(), series.Id, directMetric);
                // Interreflected values come from pairing total and direct by index, the same as
                // in the single-threaded path.
                var interreflectedResult = new SeriesResult(total.Select((v, i) => v - directValues[i]), interreflectedMetric.ToString(), series.Id, interreflectedMetric);

                return new[] { totalResult, directResult, interreflectedResult };
            }
            finally
            {
                // All four arrays are destroyed whether the method returns normally, returns null
                // on cancel, or throws.
                HeliosSafeArray.DestroySafeArray(pPositions);
                HeliosSafeArray.DestroySafeArray(pDirections);
                HeliosSafeArray.DestroySafeArray(pIlluminance);
                HeliosSafeArray.DestroySafeArray(pDirect);
            }
        }

        /// <summary>
        /// For each point, the meter is placed ExitanceMeterOffsetDistance along the point's
        /// direction and looks back along the reversed direction. The wrapper returns the value
        /// and, through the ref argument, the surface point it hit. A point whose hit lies farther
        /// from the original position than MaximumExitanceDistance gets NaN.
        /// </summary>
        private SeriesResult CalculateExitance(Series series)
        {
            List<double> values = new List<double>(series.CalcPointsCount);
            // Squared distances are compared, so no square root is needed. For example, a maximum
            // of 10 gives 100, and a hit 12 away has 144, which exceeds it and yields NaN.
            var allowedDistanceSqr = Math.Pow(Radiosity.MaximumExitanceDistance, 2);

            for (int pointIndex = 0, loopTo = series.CalcPointsCount - 1; pointIndex <= loopTo; pointIndex++)
            {
                Vector3 position = series.Positions[pointIndex].Transform(Environment.Transform);
                Vector3 direction = series.Directions(pointIndex).Transform(Environment.Transform, true, false);

                // Starts as null and is filled by the wrapper through the ref argument before the
                // distance is measured.
                Vector3 pointOnSurface = null;
                double value = Helios.HeliosWrapper.CalculateLuminanceMeterExitance(position + (direction * ExitanceMeterOffsetDistance), -direction, ref pointOnSurface);

                // Since Exitance uses the difference in position from the sensor to the surface, we need to
                // check if this value is acceptable
                var actualDistanceSqr = new LineSegment3(position, pointOnSurface).LengthSquared;


                if (actualDistanceSqr > allowedDistanceSqr)
                {
                    value = Double.NaN;
                }

                values.Add(value);
                
                CalcValuesCalculated(1, true);
                if (Calculation.CalcPointsCanceled)
                {
                    return null;
                }
            }

            return new SeriesResult(values, Metric.Exitance.ToString(), series.Id, Metric.Exitance);
        }

        /// <summary>
        /// Diffuse luminance is taken as exitance divided by pi, a Lambertian surface's relation;
        /// for example, 314.16 lux gives about 100. NaN exitance values stay NaN.
        /// </summary>
        private SeriesResult CalculateLuminanceDiffuse(Series series, SeriesResult exitance)
        {
            // If there is no previous calculated value, then check.
            int calculatedSeries = series.CalcPointsCount;
            if (exitance is null)
            {
                exitance = CalculateExitance(series);
                // A canceled exitance run gives no luminance either.
                if (exitance is null)
                    return null;
                // A freshly computed exitance already reported progress for every point, so zero
                // is reported here to avoid counting those points twice. Reused exitance reports
                // the full point count.
                calculatedSeries = 0;
            }

            var values = exitance.Values.Select(v => v.ToLux() / Math.PI);

            CalcValuesCalculated(calculatedSeries, true);

            return new SeriesResult(values, Metric.LuminanceDiffuse.ToString(), series.Id, Metric.LuminanceDiffuse);
        }

        /// <summary>
        /// Both paths apply the same floor of ten, so their values agree apart from how the wrapper
        /// is called.
        /// </summary>
        private SeriesResult CalculateUnifiedGlareRating(Series series)
        {
            if (CalculateCalcPointsMultiThreaded)
            {
                return CalculateUnifiedGlareRatingMultiThreaded(series);
            }
            else
            {
                return CalculateUnifiedGlareRatingSingleThreaded(series);
            }
        }

        /// <summary>
        /// Positions and directions are transformed per point as for illuminance, and progress and
        /// cancel are checked after each point. The floor replaces a value such as 7.3 with 10,
        /// while 18 stays 18.
        /// </summary>
        private SeriesResult CalculateUnifiedGlareRatingSingleThreaded(Series series)
        {
            List<double> values = new List<double>(series.CalcPointsCount);

            for (int pointIndex = 0, loopTo = series.CalcPointsCount - 1; pointIndex <= loopTo; pointIndex++)
            {
                var position = series.Positions[pointIndex].Transform(Environment.Transform);
                var direction = series.Directions(pointIndex).Transform(Environment.Transform, true, false);

                var value = Helios.HeliosWrapper.CalculateUnifiedGlareRating(position, direction, false);
                values.Add(value);
                CalcValuesCalculated(1, true);
                if (Calculation.CalcPointsCanceled)
                {
                    return null;
                }
            }
            // Minimum value of ten.
            return new SeriesResult(values.Select(v => Math.Max(10, v)), Metric.UnifiedGlareRating.ToString(), series.Id, Metric.UnifiedGlareRating);
        }

        private SeriesResult CalculateUnifiedGlareRatingMultiThreaded(Series series)
        {
            IntPtr pPositions = default;
            IntPtr pDirections = default;
            IntPtr pValues = default;

            try
            {
                pPositions = CreatePositionsSafeArray(series);
                // The glare path builds its directions array with TwoDimensional true, whereas the
                // illuminance path passes false.
                pDirections = CreateDirectionsSafeArray(series, TwoDimensional: true);
                pValues = CreateValuesSafeArray(series.CalcPointsCount);

                // As with illuminance, the wait and the cancel check run only when this call
                // returns true.
                if (Helios.HeliosWrapper.CalculateUnifiedGlareRating(pPositions, pDirections, pValues, false))
                {
                    WaitForMultithreadedCalcPointsCalculationToComplete(series.CalcPointsCount, Metric.UnifiedGlareRating);

                    if (Calculation.CalcPointsCanceled)
                    {
                        return null;
                    }
                }

                var values = HeliosSafeArray.ConvertToManagedArrayDouble1d(pValues);
                // The same floor of ten is applied here as in the single-threaded path.
                return new SeriesResult(values.Select(v => Math.Max(10, v)), Metric.UnifiedGlareRating.ToString(), series.Id, Metric.UnifiedGlareRating);
            }
            finally
            {
                HeliosSafeArray.DestroySafeArray(pPositions);
                HeliosSafeArray.DestroySafeArray(pDirections);
                HeliosSafeArray.DestroySafeArray(pValues);
            }
        }

        /// <summary>
        /// Divides each illuminance value by the basis returned from the wrapper; for example, 250
        /// with a basis of 10000 gives 0.025. A basis of exactly zero makes every value zero
        /// instead of dividing.
        /// </summary>
        private SeriesResult CalculateDaylightFactor(Series series, SeriesResult illuminance, IReadOnlyDictionary<CalculationParameter, string> parameters)
        {
            double lampLumens = Helios.HeliosWrapper.CalculateDaylightFactorBasis();
            var resultValues = illuminance.Values.Select(v =>
            {
                if (lampLumens == 0d)
                    return 0d;

                return v / lampLumens;
            });

            return new SeriesResult(resultValues, Metric.DaylightFactor.ToString(), series.Id, Metric.DaylightFactor);
        }

        /// <summary>
        /// Computes daylight factor point by point straight from the wrapper, using transformed
        /// positions only, and returns null on cancel.
        /// </summary>
        private SeriesResult CalculateDaylightFactorSingleThreaded(Series series, bool daylightExterior)
        {
            List<double> values = new List<double>(series.CalcPointsCount);

            for (int pointIndex = 0, loopTo = series.CalcPointsCount - 1; pointIndex <= loopTo; pointIndex++)
            {
                var value = Helios.HeliosWrapper.CalculateDaylightFactor(series.Positions[pointIndex].Transform(Environment.Transform), interior: !daylightExterior, considerTransitionSurfacesAsOpenings: false);
                values.Add(value);
                CalcValuesCalculated(1, true);
                if (Calculation.CalcPointsCanceled)
                {
                    return null;
                }
            }
            return new SeriesResult(values, Metric.DaylightFactor.ToString(), series.Id, Metric.DaylightFactor);
        }

        /// <summary>
        /// Sends all positions in one safe array call, waits when the call returns true, and
        /// destroys both arrays in the finally block.
        /// </summary>
        private SeriesResult CalculateDaylightFactorMultiThreaded(Series series, bool daylightExterior)
        {
            IntPtr pPositions = default;
            IntPtr pValues = default;

            try
            {
                pPositions = CreatePositionsSafeArray(series);
                pValues = CreateValuesSafeArray(series.CalcPointsCount);

                if (Helios.HeliosWrapper.CalculateDaylightFactor(pPositions, pValues, interior: !daylightExterior, considerTransitionSurfacesAsOpenings: false))
                {
                    WaitForMultithreadedCalcPointsCalculationToComplete(series.CalcPointsCount, Metric.DaylightFactor);

                    if (Calculation.CalcPointsCanceled)
                    {
                        return null;
                    }
                }
                return new SeriesResult(HeliosSafeArray.ConvertToManagedArrayDouble1d(pValues), Metric.DaylightFactor.ToString(), series.Id, Metric.DaylightFactor);
            }
            finally
            {
                HeliosSafeArray.DestroySafeArray(pPositions);
                HeliosSafeArray.DestroySafeArray(pValues);
            }
        }

        /// <summary>
        /// PPFD runs through the illuminance pipeline unchanged and only labels its three results
        /// with the PPFD metric triple.
        /// </summary>
        private IReadOnlyList<SeriesResult> CalculatePhotosyntheticPhotonFluxDensity(Series series, IReadOnlyDictionary<CalculationParameter, string> parameters)
        {
            return CalculateIlluminance(series, parameters, Metric.PhotosyntheticPhotonFluxDensity, Metric.DirectPhotosyntheticPhotonFluxDensity, Metric.InterreflectedPhotosyntheticPhotonFluxDensity);
        }

        /// <summary>
        /// Builds sub-series from the series and resolution, takes the total illuminance of each,
        /// and averages them per point. For example, with a resolution of 4 and values 100, 200,
        /// 300 and 400 at one point, the result is 250. At least resolution sub-series are needed,
        /// each with a value for every position, or the indexing throws.
        /// </summary>
        private SeriesResult CalculateCylindricalIlluminance(Series series, int resolution, IReadOnlyDictionary<CalculationParameter, string> parameters)
        {
            // Create the HIR calcpoints series that will be used for cylindrical illuminance.
            IReadOnlyList<Series> cylindricalIlluminanceSeries = CreateCylindricalIlluminanceSeries(series, resolution);

            // Collection of the total illuminance result of each series.
            var cylindricalIlluminance = new List<SeriesResult>();

            // Calculate each series
            foreach (var seriesItem in cylindricalIlluminanceSeries)
            {
                // Carry out the calculation to the Illuminance Series
                var illuminanceResults = CalculateIlluminance(seriesItem, parameters, Metric.CylindricalIlluminance, Metric.None, Metric.None);
                // A canceled sub-series gives no cylindrical result.
                if (illuminanceResults is null)
                    return null;

                // Add the total illuminance result to our collection.
                cylindricalIlluminance.Add(illuminanceResults.First());
            }

            // Create a full mapping point of all points stored in the cylindrical illuminance
            // series so that we can use the average for calculating the value.
            var cylindricalIlluminanceResults = new List<double>();

            // Ensure a matching count of calculated cylindrical illuminance lists to points
            for (int i = 0, loopTo = series.Positions.Count() - 1; i <= loopTo; i++)
            {
                // The sum restarts at zero for each point, so averages never mix points.
                double providedSum = 0d;

                // Average all rows with a matching index
                for (int j = 0, loopTo1 = resolution - 1; j <= loopTo1; j++)
                {
                    // j selects the sub-series and i the point, so each step adds one sub-series'
                    // value for the same point.
                    providedSum += cylindricalIlluminance[j].Values[i];
                }

                // Add to provided collection
                cylindricalIlluminanceResults.Add(providedSum / resolution);
            }

            // The returned result takes its id, name and metric from the first sub-series' result,
            // with only the averaged values swapped in.
            return cylindricalIlluminance.First().WithValues(cylindricalIlluminanceResults.ToImmutableArray());
        }

        private SeriesResult CalculateCylindricalIlluminanceToIlluminance(Series series, SeriesResult cylindricalIlluminanceSeries, SeriesResult horizontalIlluminanceSeries, IReadOnlyDictionary<CalculationParameter, string> parameters)
        {
            // In the event there are no previous metrics to draw from, we need to calculate both here.
            if (horizontalIlluminanceSeries is null)
                horizontalIlluminanceSeries = CalculateIlluminance(series, parameters)?.First();

            // Cylindrical illuminance is calculated here only when no earlier result exists. Its
            // order before the ratio normally supplies one when the series requested it.
            if (cylindricalIlluminanceSeries is null)
                cylindricalIlluminanceSeries = CalculateCylindricalIlluminance(series, CylindricalIlluminanceUtilities.CylindricalResolution, parameters);
            // Either run canceled gives no ratio.
            if (horizontalIlluminanceSeries is null || cylindricalIlluminanceSeries is null)
                return null;

            // Now we have the required values we can use the generated values.
            var cylindricalIlluminanceValues = cylindricalIlluminanceSeries.Values;
            var horizontalIlluminanceValues = horizontalIlluminanceSeries.Values;

            // Zip pairs cylindrical and horizontal values by index and stops at the shorter list.
            // Each ratio is a plain double division, so 120 over 300 gives 0.4, and a horizontal
            // value of zero gives infinity or NaN.
            return new SeriesResult(cylindricalIlluminanceValues.Zip(horizontalIlluminanceValues, (x, y) => x / y).ToImmutableArray(), 
                Metric.CylindricalIlluminanceToIlluminance.ToString(), series.Id, Metric.CylindricalIlluminanceToIlluminance);
                
        }
    }
}
