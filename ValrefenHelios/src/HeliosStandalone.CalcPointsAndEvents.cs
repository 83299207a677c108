/*
 * Sizes annual daylight meters, waits on the native Helios wrapper while meter and annual daylight
 * calculations run, and feeds the counts it polls into a running progress total. Both wait loops
 * block the calling thread between polls and pass their counts to CalcValuesCalculated, which
 * shares _CalcValuesCalculated_tempCount across calls so provisional counts can be replaced later.
 * Drawing rebuilds the contour styles, keeps only results matching the selected metric or
 * component, converts them to display units and hands them to a points-and-contours renderer. A
 * one-off illuminance query reads a typed point and normal, and a set of delegate types defines
 * the environment, raytrace and calculation event signatures.
 */
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Graphics;
using Valrefen.Graphics.OpenGL;
using Valrefen.Helios.Helios;
using Valrefen.UI;
using Valrefen.WeatherData;
using Microsoft.VisualBasic;
using System;
using System.Collections.Immutable;
using System.Linq;
using System.Runtime.Versioning;
using System.Threading;
using System.Windows.Forms;

namespace Valrefen.Helios
{
    public partial class HeliosStandalone
    {
        /// <summary>
        /// Only this class can assign it; other code reads it as a shared static default.
        /// </summary>
        public static Color4 DefaultBackgroundColor { get; private set; } = new(0.15, 0.15, 0.2);

        /// <summary>
        /// The fixed-size setting wins and gives a square whose side is twice the radius, so a
        /// radius of 0.5 gives 1 by 1. Otherwise the series geometry decides: regions use their
        /// two-dimensional point spacing as is, lines a square of the line spacing, and any other
        /// geometry the definition's minimum spacing.
        /// </summary>
        private static Vector2 GetDaylightMeterSize(SimpleDefinition definition, Series series, DaylightParameters parameters)
        {
            if (parameters.AnnualDaylightMeterFixedSize)
            {
                var meterSize = parameters.AnnualDaylightMeterRadius * 2;
                return new Vector2(meterSize, meterSize);
            }

            var seriesGeometry = definition.GetSeriesGeometry(series.Id);

            if (seriesGeometry is Region3)
            {
                return definition.Options.RegionOptions.PointSpacing;
            }

            if (seriesGeometry is LineString3)
            {
                return new Vector2(definition.Options.LineOptions.PointSpacing, definition.Options.LineOptions.PointSpacing);
            }

            return new Vector2(definition.MinimumCalcPointsSpacing, definition.MinimumCalcPointsSpacing);
        }

        /// <summary>
        /// Polls the wrapper until it reports completion or the user cancels. Every poll before the
        /// last is added as a provisional count, so each new poll replaces the previous one instead
        /// of adding to it.
        /// </summary>
        private void WaitForMultithreadedCalcPointsCalculationToComplete(int pointsCount, Metric metric)
        {
            // we have to wait for all calcpoints to be calculated

            var complete = false;
            var pointsCalculated = 0;

            while (complete == false)
            {
                complete = HeliosWrapper.IsMeterCalculationComplete(ref pointsCalculated);

                if (metric == Metric.CylindricalIlluminance)
                {
                    // For this metric the wrapper counts CylindricalResolution units per point, so
                    // dividing gives points; for example 480 with a resolution of 8 gives 60, and
                    // integer division drops any partial point.
                    pointsCalculated /= CylindricalIlluminanceUtilities.CylindricalResolution;
                }

                // all points are complete... so, the earlier, temporary additions must be corrected by subtracting _tempCount

                if (complete)
                {
                    // The final count is permanent, so the provisional amount is cleared and not
                    // subtracted again on a later call.
                    CalcValuesCalculated(pointsCalculated, true);
                }
                else
                {
                    CalcValuesCalculated(pointsCalculated, false);

                    // Cancellation is checked only on incomplete polls; breaking out leaves the
                    // last count stored as provisional.
                    if (Calculation.CalcPointsCanceled)
                    {
                        break;
                    }

                    // The interval is rounded to whole milliseconds; a value under 0.5 gives
                    // Sleep(0), which only yields the thread.
                    Thread.Sleep((int)Math.Round(Calculation.UpdateProgressInterval));
                }
            }
        }

        /// <summary>
        /// Uses the same polling as the meter wait, but it counts annual samples, caps them at
        /// sampleCount and multiplies by the number of meters in the given layer.
        /// </summary>
        private void WaitForAnnualDaylightCalcPointsCalculationToComplete(int sampleCount, int layerindex)
        {
            var complete = false;
            var totalSamplesCalculated = 0;

            while (complete == false)
            {
                complete = HeliosWrapper.IsCalculateAnnualDaylightIlluminanceComplete(ref totalSamplesCalculated);

                // The cap keeps reported progress from going past the expected total if the
                // wrapper returns more samples than requested.
                if (totalSamplesCalculated > sampleCount)
                {
                    totalSamplesCalculated = sampleCount;
                }

                // Each sample covers every meter in the layer; for example 10 samples over 25
                // meters reports 250 values.
                var daylightMeterCount = totalSamplesCalculated * HeliosWrapper.AnnualDaylightMeterCount(layerindex);

                // all points are complete... so, the earlier, temporary additions must be corrected by subtracting _tempCount

                if (complete)
                {
                    CalcValuesCalculated(daylightMeterCount, true);
                }
                else
                {
                    CalcValuesCalculated(daylightMeterCount, false);

                    if (Calculation.CalcPointsCanceled)
                    {
                        break;
                    }

                    Thread.Sleep((int)Math.Round(Calculation.UpdateProgressInterval));
                }
            }
        }

        /// <summary>
        /// Adds count to the total and takes away the previous provisional count. Polls of 100 and
        /// 250 (provisional) and then 300 (permanent) add a net 100, then 150, then 50: 300 in all,
        /// and the stored count is back to 0.
        /// </summary>
        private void CalcValuesCalculated(int count, bool permanent)
        {
            Calculation.Duration = CalculationTimer.Elapsed;

            Calculation.CalcValuesCalculated += count;
            Calculation.CalcValuesCalculated -= _CalcValuesCalculated_tempCount;

            if (permanent == true)
            {
                _CalcValuesCalculated_tempCount = 0;
            }
            else
            {
                _CalcValuesCalculated_tempCount = count;
            }

            // Runs after the duration and total are set, so the progress report sees both.
            TryUpdateProgress();
        }

        // draw the calculated points
        private void DrawCalcPoints(DisplayParameters display, DefinitionGroup? definitions, SeriesGroup? series, ResultGroup? results, Renderer renderer, AlignVertical verticalAlignment, AlignHorizontal horizontalAlignment, string styleIdSuffix)
        {
            // With no definitions, series or results there is nothing to draw, so the method
            // returns before changing any display state.
            if (definitions == null)
            {
                return;
            }

            if (series == null)
            {
                return;
            }

            if (results == null)
            {
                return;
            }

            // The contour styles are rebuilt for the current results and units between BeginUpdate
            // and EndUpdate. ShowContours is saved before the rebuild and restored after it, so
            // the contour toggle keeps its value whatever the rebuild does.
            display.BeginUpdate();
            var displayShowContoursWasChecked = display.ShowContours;
            display.ContourStyles = ContourStyles.CreateContourStyles(display.ContourStyles, results.Results, display.IlluminanceUnits, false);
            display.ShowContours = displayShowContoursWasChecked;

            display.EndUpdate(false);

            // Text style and colour, contour styles, visibility flags, precision, and one size
            // factor used in three slots come from the display; the null slots are left unset.
            CalcPointsDisplayStyle displayStyle = new(new TextStyle(display.CalcPointsTextStyle, display.CalcPointsColor), null, null, null, null, null, null, display.ContourStyles, display.CalcPoints, display.ShowMarkPoints, true, display.ShowMeterIndicators, false, display.ShowContours, display.ShowIsolines, display.ShowSpatialMaps, display.CalcPointsSizeFactor, display.CalcPointsSizeFactor, display.CalcPointsSizeFactor, null, verticalAlignment, horizontalAlignment, display.CalcPointsPrecisionMode, display.CalcPointsPrecision);

            CalcPointsAndContoursRenderer pointsRenderer = new(renderer, displayStyle, display.CalcPointsMetric)
            {
                Transform = this.Environment.Transform,
                CalcPointsDisplayStyleIdSuffix = styleIdSuffix
            };

            // First throws when the result group is empty, so at least one result must be present
            // when this line runs.
            DisplayMetric(display, results.Results.First().Metric);

            // Keeps only the results that DisplayMetric accepts, so one component, such as direct
            // or interreflected, is drawn at a time.
            var enabled = results.Results.Where(r => DisplayMetric(display, r.Metric));

            results = new ResultGroup(enabled.Select(r => r.ConvertToDisplayUnits(display.IlluminanceUnits)));

            {
                // If no result passes the filter, the renderer is never called.
                if ((results.Results.Count()) > 0)
                {
                    pointsRenderer.Draw(definitions, series, results, false);
                }
            }
        }

        /// <summary>
        /// Determine if the specified metric is enabled based on which component of the result group is selected for display.
        /// </summary>
        public static bool DisplayMetric(DisplayParameters display, Metric metric)
        {
            // For exitance and cylindrical illuminance, the Exitance component setting picks one
            // of three related metrics. For example, cylindrical with Direct accepts only
            // CylindricalDirect. Any other selected metric must match exactly.
            if (display.CalcPointsMetric == Metric.Exitance)
            {
                switch (display.Exitance)
                {
                    case HR_DisplayComponent.Composite:
                        return metric == Metric.Exitance;
                    case HR_DisplayComponent.Interreflected:
                        return metric == Metric.InterreflectedIlluminance;
                    case HR_DisplayComponent.Direct:
                        return metric == Metric.DirectIlluminance;
                    default:
                        // An unrecognised component matches no metric, so nothing is drawn.
                        return false;
                }
            }

            if (display.CalcPointsMetric == Metric.CylindricalIlluminance)
            {
                // The cylindrical case is also driven by the Exitance component setting.
                switch (display.Exitance)
                {
                    case HR_DisplayComponent.Composite:
                        return metric == Metric.CylindricalIlluminance;
                    case HR_DisplayComponent.Interreflected:
                        return metric == Metric.CylindricalInterreflected;
                    case HR_DisplayComponent.Direct:
                        return metric == Metric.CylindricalDirect;
                    default:
                        return false;
                }
            }

            return metric == display.CalcPointsMetric;
        }

        /// <summary>
        /// Prompts for a point and a normal, calculates the illuminance at that single spot, and
        /// shows the direct and total values in a message box.
        /// </summary>
        public void CalculateIlluminance()
        {
            const string userInput_default = "(0, 0, 0), (0, 0, 1)";
            const string title = "HR_CalcIlluminance Input";
            const string prompt = "(Px, Py, Pz), (Nx, Ny, Nz)";

            var userInput = Interaction.InputBox(prompt, title, userInput_default);

            // Removing every bracket leaves six comma-separated numbers; the default input becomes
            // 0, 0, 0, 0, 0, 1.
            userInput = userInput.Replace("(", null!).Replace(")", null!);

            var values = userInput.Split(char.Parse(","));

            // Fewer than six parts, including the empty string returned when the box is cancelled,
            // ends without calculating; any parts after the sixth are ignored.
            if (values.Length < 6)
            {
                return;
            }

            var point = new Vector3(values[0].ToDouble(), values[1].ToDouble(), values[2].ToDouble());
            var normal = new Vector3(values[3].ToDouble(), values[4].ToDouble(), values[5].ToDouble());

            // The meter is opened just for this single calculation and closed right after it. The
            // direct part comes back through the ref argument and the total as the return value.
            HeliosWrapper.OpenMeter(false);

            double direct = 0;
            var total = HeliosWrapper.CalculateIlluminance(point, normal, ref direct, true);

            HeliosWrapper.CloseMeter();

            var s = "";
            s += "Point:   " + point.ToString() + System.Environment.NewLine;
            s += "Normal:  " + normal.ToString() + System.Environment.NewLine + System.Environment.NewLine;

            // Three decimal places, so 12.3456 is shown as 12.346.
            s += "Direct:  " + Strings.Format(direct, "0.000") + System.Environment.NewLine;
            s += "Total:   " + Strings.Format(total, "0.000");

            MessageBox.Show(s, "HR_CalcIlluminance Results");
        }

        #region Events

        /// <summary>
        /// Most of these event signatures carry no data; UpdateDisplayViewer passes the display
        /// parameters.
        /// </summary>
        public delegate void EnvironmentOpeningEventHandler();

        public delegate void EnvironmentLoadingEventHandler();

        public delegate void EnvironmentOpenedEventHandler();

        public delegate void EnvironmentLoadedEventHandler();

        public delegate void EnvironmentClosedEventHandler();

        public delegate void WeatherDatabaseUnavailableEventHandler();

        public delegate void CalculationParametersInitializedEventHandler();

        public delegate void UpdateDisplayViewerEventHandler(DisplayParameters display);

        public delegate void RaytraceDisplayEventHandler();

        public delegate void RaytraceStartingEventHandler();

        /// <summary>
        /// Passes the fraction complete, the rays processed so far and the elapsed time.
        /// </summary>
        public delegate void RaytraceProgressEventHandler(double fractionComplete, int raysProcessed, TimeSpan duration);

        public delegate void RaytraceCompleteEventHandler();

        public delegate void RaytraceCanceledEventHandler();

        public delegate void AnnualDaylightResultsCalculatingEventHandler();

        public delegate void AnnualDaylightResultsCalculatedEventHandler();

        public delegate void AnnualDaylightMetersCreatingEventHandler();

        public delegate void DaylightingSunBelowHorizonEventHandler();

        public delegate void CalculationStartingEventHandler();

        public delegate void CalcPointsLoadedEventHandler();
        public delegate void CalcPointsSavedEventHandler();

        public delegate void CalcPointsCalculatedEventHandler();

        public delegate void CalculationStepEventHandler();

        public delegate void CalculationProgressEventHandler();

        public delegate void CalculationCompleteEventHandler();

        public delegate void CalculationCanceledEventHandler();

        #endregion Events
    }
}
