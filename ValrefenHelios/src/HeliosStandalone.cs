/*
 * Carries data back and forth between the managed model objects and the Helios wrapper. It covers
 * scene display, environment statistics, radiosity and meshing settings, and summary files. Most
 * readers follow one pattern: seed locals from the current managed values, pass them by ref to a
 * wrapper getter, then copy each local back. DisplayEnvironmentInternal captures the environment
 * and refreshes the statistics first. It then builds either legacy OpenGL display lists or
 * surfaces parsed from a saved display-data file, redraws calc points and registers the scene
 * bounds. The remaining methods serialize the calculation summary and write a tab-separated
 * statistics report.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using CalcPoints = Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Graphics.OpenGL;
using Valrefen.Helios.DisplayData;
using Valrefen.UI;

namespace Valrefen.Helios
{
    public partial class HeliosStandalone
    {
        /// <summary>
        /// Order matters here. The annual sample is set before the capture, and
        /// GetEnvironmentParameters runs right after it, so EnvironmentStatistics holds this
        /// capture's limits by the time the bounding box is added at the end. The display
        /// parameters are applied before any list is built so the build uses them. Two rendering
        /// paths follow: legacy OpenGL display lists, or polygons read back from a file.
        /// </summary>
        private void DisplayEnvironmentInternal(DisplayParameters display)
        {
            SetAnnualDaylightSample(display.Sample);
            Helios.HeliosWrapper.CaptureEnvironment(false);
            GetEnvironmentParameters();
            UpdateDisplayEnvironmentParameters(display);
            SetDisplayParameters(display);
            if (CanvasOpenGL.LegacyOpenGL)
            {
                // An index of zero means no list has been allocated yet. Once one is generated it
                // is stored on the display and rebuilt in place on later calls.
                if (display.HeliosDisplayListIndex == 0)
                {
                    display.HeliosDisplayListIndex = HeliosFunctions.GenList();
                }
                // The plain wireframe overlay is baked into the main list only when the overlay is
                // on and it is not a false-color overlay. The sky dome is drawn only when daylight
                // is also on.
                Helios.HeliosWrapper.BuildDisplayListOpenGL(display.HeliosDisplayListIndex, display.Mode, display.Exitance, display.Textures, display.ApplyMaximum, display.IlluminanceMode, display.MeshOverlayEnabled && (!display.FalseColorMeshOverlay), display.PatchElementMeshOverlay, display.SkyDome && display.Daylight, display.TransitionSurfaceOrientaionVectors, display.LuminousBox, display.AnnualDaylightMeters, display.ExcludeBlackPolygons, display.LuminousBoxMode);
                // A false-color mesh overlay gets its own list, built in hidden-wireframe mode, so
                // the renderer can switch it on or off apart from the shaded scene.
                if (display.MeshOverlayEnabled && display.MeshMode == MeshOverlayMode.FalseColor)
                {
                    if (display.OverlayDisplayListIndex == 0)
                    {
                        display.OverlayDisplayListIndex = HeliosFunctions.GenList();
                    }
                    // DisplayColor is global wrapper state. It is switched to the mesh color only
                    // for this build and then set back to display.Color, so later builds use the
                    // regular color.
                    Helios.HeliosWrapper.DisplayColor = display.ColorMeshMode;
                    Helios.HeliosWrapper.BuildDisplayListOpenGL(display.OverlayDisplayListIndex, HR_DisplayMode.RenderWireframeHidden, display.Exitance, display.Textures, display.ApplyMaximum, display.IlluminanceMode, display.MeshMode == MeshOverlayMode.Default, display.PatchElementMeshOverlay, display.SkyDome && display.Daylight, display.TransitionSurfaceOrientaionVectors, display.LuminousBox, display.AnnualDaylightMeters, display.ExcludeBlackPolygons, display.LuminousBoxMode);
                    Helios.HeliosWrapper.DisplayColor = display.Color;
                }
                // The renderer gets both list handles on every call. Whether the overlay list is
                // drawn is decided only by HeliosOverlayEnabled.
                display.Renderer.HeliosDisplayList = display.HeliosDisplayListIndex;
                display.Renderer.HeliosOverlayDisplayList = display.OverlayDisplayListIndex;
                display.Renderer.HeliosOverlayEnabled = display.MeshOverlayEnabled && (display.MeshMode == MeshOverlayMode.FalseColor);
                // Polygon offset depends on the mesh mode alone, not on whether the overlay is
                // enabled.
                display.Renderer.HeliosPolygonOffsetEnabled = display.MeshMode == MeshOverlayMode.FalseColor;
            }
            else
            {
                // The wrapper writes its display data to a file next to the environment file, with
                // the last extension replaced. For example, room.env becomes room.rendering.ddf.
                string tempFile = Path.ChangeExtension(EnvironmentFilePath, ".rendering.ddf");
                // If the save reports failure, no Helios surfaces are added. Calc points and the
                // bounding box are still handled below.
                if (SaveDisplayData(tempFile))
                {
                    DisplayData.DisplayData displayData = new DisplayData.DisplayData();
                    displayData.Parse(tempFile);
                    // Only the front faces are filled, so front faces stay visible.
                    display.Renderer.AddSurfaces(displayData.Polygons.Select(x => new Surface3(x)), "Helios Display Data", new SurfaceStyle(new Color4(1, 1, 1), SurfaceStyle.Visiblity.Front));
                }
            }
            // With the metric set to None, any existing calc-point renderer is left as it is and
            // nothing is redrawn.
            if (display.CalcPointsMetric != CalcPoints.Metric.None)
            {
                // && binds tighter than ||. The test therefore reads as NotStarted, or Complete
                // and not canceled. In any other state, such as a calculation still running, the
                // previous calc-point drawing stays on screen.
                if (Calculation.ProgressState == CalculationProgressState.NotStarted || Calculation.ProgressState == CalculationProgressState.Complete && Calculation.CalcPointsCanceled == false)
                {
                    // The previous calc-point renderer frees its resources and leaves the display
                    // before it is replaced. Otherwise each redisplay would leave its GPU resources
                    // and its labels behind.
                    CalcPointsRenderer?.CleanUpResources();
                    display.Renderer.RemoveRenderer(CalcPointsRenderer);
                    CalcPointsRenderer = new Renderer("Calc Points Renderer");
                    display.Renderer.AddRenderer(CalcPointsRenderer);
                    // Annual daylight meter results are shown only for horizontal illuminance with
                    // annual daylight on, a sample chosen and the annual results calculated. Every
                    // other case draws the regular calc-point results.
                    if (display.CalcPoints && Daylighting.DaylightEnabled && Daylighting.AnnualDaylightEnabled && AnnualDaylightSample != null && AnnualDaylightElementMeterResults != null && display.CalcPointsMetric == CalcPoints.Metric.Illuminance)
                    {
                        // The meter results for the chosen sample are taken with null entries
                        // filtered out, then wrapped in a ResultGroup. They are drawn with
                        // bottom-left alignment under the key AnnualElementMeter.
                        CalcPoints.ResultGroup annualDaylightElementMeterSeriesResults = new CalcPoints.ResultGroup(AnnualDaylightElementMeterResults.GetResults(AnnualDaylightSample).WhereNotNullValrefen());
                        DrawCalcPoints(display, CalcPointsDefinitions, CalcPointsSeries, annualDaylightElementMeterSeriesResults, CalcPointsRenderer, AlignVertical.Bottom, AlignHorizontal.Left, "AnnualElementMeter");
                        if (AnnualDaylightVirtualMeterResults != null)
                        {
                            // Virtual meter results are optional. When present they are aligned to
                            // the top, so their labels sit apart from the bottom-aligned element
                            // meter labels.
                            CalcPoints.ResultGroup annualDaylightVirtualMeterResults = new CalcPoints.ResultGroup(AnnualDaylightVirtualMeterResults.GetResults(AnnualDaylightSample).WhereNotNullValrefen());
                            DrawCalcPoints(display, CalcPointsDefinitions, CalcPointsSeries, annualDaylightVirtualMeterResults, CalcPointsRenderer, AlignVertical.Top, AlignHorizontal.Left, "AnnualVirtualMeter");
                        }
                    }
                    else
                    {
                        // Outside the annual case, the stored calculation results are drawn with
                        // the same alignment as the element meters.
                        DrawCalcPoints(display, CalcPointsDefinitions, CalcPointsSeries, CalcPointsResults, CalcPointsRenderer, AlignVertical.Bottom, AlignHorizontal.Left, "Default");
                    }
                }
            }
            // The bounds come from EnvironmentStatistics, which GetEnvironmentParameters refreshed
            // at the start of this call.
            display.Renderer.AdditionalBoundingBoxes.Add(new AxisAlignedBoundingBox3(EnvironmentStatistics.Minimum, EnvironmentStatistics.Maximum));
        }

        /// <summary>
        /// Passes the call straight to the wrapper and returns its success flag. The non-legacy
        /// display path depends on that flag before it parses the file.
        /// </summary>
        public bool SaveDisplayData(string filepath)
        {
            return Helios.HeliosWrapper.SaveDisplayData(filepath);
        }

        /// <summary>
        /// Seeds each local from EnvironmentStatistics, lets the wrapper fill it by ref, then
        /// stores it back. A value the wrapper leaves alone therefore keeps its current value.
        /// </summary>
        private void GetEnvironmentParameters()
        {
            Vector3 maximum = EnvironmentStatistics.Maximum;
            Vector3 minimum = EnvironmentStatistics.Minimum;
            Helios.HeliosWrapper.GetEnvironmentLimits(ref maximum, ref minimum);
            EnvironmentStatistics.Maximum = maximum;
            EnvironmentStatistics.Minimum = minimum;
            long instanceCount = EnvironmentStatistics.InstanceCount;
            long surfaceCount = EnvironmentStatistics.SurfaceCount;
            long patchCount = EnvironmentStatistics.PatchCount;
            long elementCount = EnvironmentStatistics.ElementCount;
            long vertexCount = EnvironmentStatistics.VertexCount;
            // These locals are Int32 while the counts above are long. C# ref arguments must match
            // the parameter type exactly, so these types must follow the wrapper's signature.
            Int32 luminaireCount = EnvironmentStatistics.LuminaireCount;
            Int32 attributeCount = EnvironmentStatistics.AttributeCount;
            Int32 photometricFileCount = EnvironmentStatistics.PhotometricFileCount;
            Int32 textureCount = EnvironmentStatistics.TextureCount;
            Int32 lightingChannelCount = EnvironmentStatistics.LightingChannelCount;
            Helios.HeliosWrapper.GetEnvrionmentStatistics(ref instanceCount, ref surfaceCount, ref patchCount, ref elementCount, ref vertexCount, ref luminaireCount, ref attributeCount, ref photometricFileCount, ref textureCount, ref lightingChannelCount);
            EnvironmentStatistics.InstanceCount = instanceCount;
            EnvironmentStatistics.SurfaceCount = surfaceCount;
            EnvironmentStatistics.PatchCount = patchCount;
            EnvironmentStatistics.ElementCount = elementCount;
            EnvironmentStatistics.VertexCount = vertexCount;
            EnvironmentStatistics.LuminaireCount = luminaireCount;
            EnvironmentStatistics.AttributeCount = attributeCount;
            EnvironmentStatistics.PhotometricFileCount = photometricFileCount;
            EnvironmentStatistics.TextureCount = textureCount;
            EnvironmentStatistics.LightingChannelCount = lightingChannelCount;
            // Unlike the illuminance values, the luminance inputs start from zero rather than from
            // the current statistics.
            double photometricMaximumExterior = 0.0d;
            double photometricMaximumInterior = 0.0d;
            double photometricMinimumExterior = 0.0d;
            double photometricMinimumInterior = 0.0d;
            double illuminceMaximumExterior = EnvironmentStatistics.Illuminance.ExteriorMaximum;
            double illuminceMaximumInterior = EnvironmentStatistics.Illuminance.InteriorMaximum;
            double illuminceMinimumExterior = EnvironmentStatistics.Illuminance.ExteriorMinimum;
            double illuminceMinimumInterior = EnvironmentStatistics.Illuminance.InteriorMinimum;
            double illuminceAverage = 0.0d;
            double illuminceArea = 0.0d;
            Helios.HeliosWrapper.GetPhotometricStatistics(ref photometricMaximumExterior, ref photometricMaximumInterior, ref photometricMinimumExterior, ref photometricMinimumInterior, ref illuminceMaximumExterior, ref illuminceMaximumInterior, ref illuminceMinimumExterior, ref illuminceMinimumInterior, ref illuminceAverage, ref illuminceArea);
            EnvironmentStatistics.Illuminance.ExteriorMaximum = illuminceMaximumExterior;
            EnvironmentStatistics.Illuminance.InteriorMaximum = illuminceMaximumInterior;
            EnvironmentStatistics.Illuminance.ExteriorMinimum = illuminceMinimumExterior;
            EnvironmentStatistics.Illuminance.InteriorMinimum = illuminceMinimumInterior;
            // Luminance values are converted with ToCandelaPerSquareMeter before they are stored.
            // Illuminance values are stored as the wrapper returned them.
            EnvironmentStatistics.Luminance.ExteriorMaximum = ValrefenUnitConversion.ToCandelaPerSquareMeter(photometricMaximumExterior);
            EnvironmentStatistics.Luminance.InteriorMaximum = ValrefenUnitConversion.ToCandelaPerSquareMeter(photometricMaximumInterior);
            EnvironmentStatistics.Luminance.ExteriorMinimum = ValrefenUnitConversion.ToCandelaPerSquareMeter(photometricMinimumExterior);
            EnvironmentStatistics.Luminance.InteriorMinimum = ValrefenUnitConversion.ToCandelaPerSquareMeter(photometricMinimumInterior);
        }
        private void SetEnvironmentParameters()
        {
        }
        /// <summary>
        /// A new summary is built on each read, so it always reflects the current Calculation and
        /// EnvironmentStatistics objects.
        /// </summary>
        public CalculationSummary CalculationSummary
        {
            get { return new CalculationSummary(Calculation, EnvironmentStatistics); }
        }
        /// <summary>
        /// Writes Calculation to CalculationSummaryFileName in the environment folder, tagged with
        /// the assembly version.
        /// </summary>
        private void SaveCalculationSummary()
        {
            ValrefenDataContractSerializer<CalculationParameters> serializer = new ValrefenDataContractSerializer<CalculationParameters>();
            // The serializer is told to throw, and the empty catch below then drops any exception.
            // A failed write leaves the caller running with no file update.
            serializer.PropagateExceptions = true;
            serializer.SerializationMode = CalculationSummarySerializationMode;
            try
            {
                serializer.SaveFile(AssemblyData.AssemblyVersion, Calculation, Path.Combine(EnvironmentFolderPath, CalculationSummaryFileName));
            }
            catch (Exception)
            { }
        }
        /// <summary>
        /// Reads the summary file back. Calculation is replaced only when a data object was loaded;
        /// a null result keeps the current parameters.
        /// </summary>
        private void LoadCalculationSummary()
        {
            ValrefenDataContractSerializer<CalculationParameters> s = new ValrefenDataContractSerializer<CalculationParameters>();
            var loaded = s.LoadFile(filepath: Path.Combine(EnvironmentFolderPath, CalculationSummaryFileName));
            CalculationParameters calcSummary = loaded.DataObject;
            if (calcSummary != null)
            {
                Calculation = calcSummary;
            }
        }

        /// <summary>
        /// Writes the calc-point statistics report to ResultsSummaryFileName in
        /// ResultsOutputFolder, overwriting any earlier file.
        /// </summary>
        public void SaveStatSummaryAGIFormat(Version productVersion)
        {
            // Each result set becomes one Statistics object wrapped for the report. With no
            // results the list is null, and the dump below then writes only its header.
            var ResultsList = CalcPointsResults?.Results.Select(x => new CalcPoints.Statistics(x)).ToList().Select(x => new StatisticsWrapper(x)).ToList();
            string printStr = "";
            // Units are fixed to footcandles and ratios are not inverted. Only the tab-separated
            // PrintStr output is kept; the compact return value is discarded.
            DumpStatSummary_AGI_Format(ResultsList, Units.Footcandles, Environment.Name, out printStr, invertRatios: false, "");
            // The product version and total calculation time are put in front of the report, above
            // the project name line.
            printStr = "Version:\t" + productVersion + System.Environment.NewLine +
                       "Total Calc Time:\t" + Calculation.CalculationTimes.Total + System.Environment.NewLine +
                       printStr;
            // The output folder is created when it does not exist, so the write below does not
            // fail on a new project.
            if (!Directory.Exists(ResultsOutputFolder))
            {
                Directory.CreateDirectory(ResultsOutputFolder);
            }
            File.WriteAllText(Path.Combine(ResultsOutputFolder, ResultsSummaryFileName), printStr);
        }

        /// <summary>
        /// Builds two renderings of the same statistics. The return value is a compact one with
        /// Key=value fields separated by three spaces. PrintStr is one Key&lt;TAB&gt;value line per
        /// figure. For one Illuminance stat with average 10, maximum 20 and minimum 5, PrintStr
        /// holds a Label line, the metric with its unit abbreviation, then Average 10, Maximum 20,
        /// Minimum 5, Avg/Min 2, Max/Min 4 and Max/Avg 2, followed by variation, gradient and point
        /// count.
        /// </summary>
        private static string DumpStatSummary_AGI_Format(IEnumerable<StatisticsWrapper> stats, Units illuminanceUnits, string projectName, out string PrintStr, bool invertRatios = false, string roadwayStandardName = "")
        {
            PrintStr = "";
            string retStr = "";
            // PrintStr always begins with this header, even when no statistics follow.
            PrintStr += "Calc Pts" + System.Environment.NewLine;
            foreach (var stat in stats.EmptyIfNullValrefen())
            {
                string labelsLine = "Label" + "\t" + stat.Name + System.Environment.NewLine;
                string ratioStr;
                switch (stat.Metric)
                {
                    case Metric.Illuminance:
                        retStr += "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                        PrintStr += labelsLine + "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                        break;
                    // The vertical, cylindrical and spherical metrics add roadwayStandardName on
                    // its own line. With the default empty name this leaves a blank line.
                    case Metric.VerticalIlluminance:
                        retStr += "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                        PrintStr += labelsLine + "" + stat.Metric + "( " + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                        retStr += System.Environment.NewLine + roadwayStandardName;
                        PrintStr += System.Environment.NewLine + roadwayStandardName;
                        break;
                    case Metric.CylindricalIlluminance:
                        retStr += "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                        PrintStr += labelsLine + "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                        retStr += System.Environment.NewLine + roadwayStandardName;
                        PrintStr += System.Environment.NewLine + roadwayStandardName;
                        break;
                    case Metric.SphericalIlluminance:
                        retStr += "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                        PrintStr += labelsLine + "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                        retStr += System.Environment.NewLine + roadwayStandardName;
                        PrintStr += System.Environment.NewLine + roadwayStandardName;
                        break;
                    case Metric.HeliosPhi:
                        if (illuminanceUnits == Units.Footcandles)
                        {
                            retStr += "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                            PrintStr += labelsLine + "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                        }
                        else
                        {
                            retStr += "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                            PrintStr += labelsLine + "" + stat.Metric + " (" + stat.Metric.DisplayUnits(illuminanceUnits).Abbreviation() + ")";
                        }
                        break;
                    // These two metrics are written without a unit suffix, followed by the roadway
                    // standard line.
                    case Metric.DirectIlluminance:
                        retStr += "" + stat.Metric;
                        PrintStr += labelsLine + "" + stat.Metric;
                        retStr += System.Environment.NewLine + roadwayStandardName;
                        PrintStr += System.Environment.NewLine + roadwayStandardName;
                        break;
                    case Metric.InterreflectedIlluminance:
                        retStr += "" + stat.Metric;
                        PrintStr += labelsLine + "" + stat.Metric;
                        retStr += System.Environment.NewLine + roadwayStandardName;
                        PrintStr += System.Environment.NewLine + roadwayStandardName;
                        break;
                    case Metric.SumIlluminance:
                        retStr += "" + stat.Metric;
                        PrintStr += labelsLine + "" + stat.Metric;
                        break;
                    // A trailing newline here means a blank line appears before this metric's
                    // figures.
                    case Metric.LuminanceLevelIndex:
                        retStr += "" + stat.Metric + System.Environment.NewLine;
                        PrintStr += labelsLine + "" + stat.Metric + System.Environment.NewLine;
                        break;
                    case Metric.AccumulatedExitance:
                        retStr += "" + stat.Metric + System.Environment.NewLine;
                        PrintStr += labelsLine + "" + stat.Metric + System.Environment.NewLine;
                        break;
                    case Metric.DaylightExitanceRatio:
                        retStr += "" + stat.Metric;
                        PrintStr += labelsLine + "" + stat.Metric;
                        break;
                    case Metric.LuminanceDiffuse:
                        retStr += "" + stat.Metric + System.Environment.NewLine;
                        PrintStr += labelsLine + "" + stat.Metric + System.Environment.NewLine;
                        break;
                    // Inside the foreach, continue skips a stat whose metric is not listed above,
                    // so it leaves no trace in either output.
                    default:
                        continue;
                }
                retStr += System.Environment.NewLine;
                PrintStr += System.Environment.NewLine;
                retStr += "Average=" + "" + stat.Average + "   ";
                PrintStr += "Average\t" + "" + stat.Average + System.Environment.NewLine;

                retStr += "Maximum=" + "" + stat.Maximum + "   ";
                retStr += "Minimum=" + "" + stat.Minimum + "   ";
                PrintStr += "Maximum\t" + "" + stat.Maximum + System.Environment.NewLine;
                PrintStr += "Minimum\t" + "" + stat.Minimum + System.Environment.NewLine;
                // invertRatios swaps Avg/Min for Min/Avg and Max/Min for Min/Max. A ratio that is
                // not a finite number, such as infinity or NaN, is printed as N.A.
                if (invertRatios == false)
                {
                    ratioStr = stat.AverageToMinimumRatio.IsFiniteNumber() ? "" + stat.AverageToMinimumRatio : "N.A.";
                    retStr += "Avg/Min" + "=" + ratioStr + "   ";
                    PrintStr += "Avg/Min" + "\t" + ratioStr + System.Environment.NewLine;
                }
                else
                {
                    ratioStr = stat.MinimumToAverageRatio.IsFiniteNumber() ? "" + stat.MinimumToAverageRatio : "N.A.";
                    retStr += "Min/Avg" + "=" + ratioStr + "   ";
                    PrintStr += "Min/Avg" + "\t" + ratioStr + System.Environment.NewLine;
                }
                if (invertRatios == false)
                {
                    ratioStr = stat.MaximumToMinimumRatio.IsFiniteNumber() ? "" + stat.MaximumToMinimumRatio : "N.A.";
                    retStr += "Max/Min" + "=" + ratioStr + "   ";
                    PrintStr += "Max/Min" + "\t" + ratioStr + System.Environment.NewLine;
                }
                else
                {
                    ratioStr = stat.MinimumToMaximumRatio.IsFiniteNumber() ? "" + stat.MinimumToMaximumRatio : "N.A.";
                    retStr += "Min/Max" + "=" + ratioStr + "   ";
                    PrintStr += "Min/Max" + "\t" + ratioStr + System.Environment.NewLine;
                }
                // Max/Avg is printed in both modes.
                ratioStr = stat.MaximumToAverageRatio.IsFiniteNumber() ? "" + stat.MaximumToAverageRatio : "N.A.";
                retStr += "Max/Avg" + "=" + ratioStr + "   ";
                PrintStr += "Max/Avg" + "\t" + ratioStr + System.Environment.NewLine;
                retStr += "Coeff.Variation=" + "" + stat.CoefficientOfVariation + "   ";
                PrintStr += "Coeff.Variation\t" + "" + stat.CoefficientOfVariation + System.Environment.NewLine;
                retStr += "Uniform.Grad.=" + "" + stat.MaximumUniformityGradient + "   ";
                PrintStr += "Uniform.Grad.\t" + "" + stat.MaximumUniformityGradient + System.Environment.NewLine;
                retStr += "No.Points=" + "" + stat.Count + "   ";
                PrintStr += "No.Points\t" + "" + stat.Count + System.Environment.NewLine;
                // Only the compact output gets blank lines between stats. PrintStr entries run
                // straight on.
                retStr += System.Environment.NewLine + System.Environment.NewLine;
            }
            // The project name is added only when at least one stat had a listed metric, which
            // leaves the compact output non-empty.
            if (!String.IsNullOrEmpty(retStr))
            {
                PrintStr = projectName + System.Environment.NewLine + PrintStr;
            }
            return retStr;
        }
        /// <summary>
        /// Refreshes Radiosity from the wrapper group by group, using the same seed, ref and
        /// store-back pattern. The minimum direct illuminance and coplanar merging settings are
        /// plain wrapper properties, so they are read directly.
        /// </summary>
        private void GetRadiosityParameters()
        {
            bool ambientExitance = Radiosity.AmbientExitance;
            double ambientExitanceLevel = Radiosity.AmbientExitanceLevel;
            double ambientExitanceBleed = Radiosity.AmbientExitanceBleed;
            bool positiveOvershoot = Radiosity.PositiveOvershoot;
            bool secondarySourcesOn = Radiosity.SecondarySources.Enabled;
            double secondarySourceThreshold = Radiosity.SecondarySources.Threshold;
            bool truncatedColorBleed = Radiosity.TransitionSurfaceColorBleedEnabled;
            Helios.HeliosWrapper.GetRadiosityParameters(ref ambientExitance, ref ambientExitanceLevel, ref ambientExitanceBleed, ref positiveOvershoot, ref secondarySourcesOn, ref secondarySourceThreshold, ref truncatedColorBleed);
            Radiosity.AmbientExitance = ambientExitance;
            Radiosity.AmbientExitanceLevel = ambientExitanceLevel;
            Radiosity.AmbientExitanceBleed = ambientExitanceBleed;
            Radiosity.PositiveOvershoot = positiveOvershoot;
            Radiosity.SecondarySources.Enabled = secondarySourcesOn;
            Radiosity.SecondarySources.Threshold = secondarySourceThreshold;
            Radiosity.TransitionSurfaceColorBleedEnabled = truncatedColorBleed;
            AdaptiveSubdivisionLevel maximumExteriorSubdivisionLevel = Radiosity.AdaptiveSubdivisionExterior.MaximumSubdivisionLevel;
            AdaptiveSubdivisionLevel maximumInteriorSubdivisionLevel = Radiosity.AdaptiveSubdivisionInterior.MaximumSubdivisionLevel;
            double exteriorMinimumElementArea = Radiosity.AdaptiveSubdivisionExterior.MinimumElementArea;
            double interiorMinimumElementArea = Radiosity.AdaptiveSubdivisionInterior.MinimumElementArea;
            double exteriorLuminanceThreshold = Radiosity.AdaptiveSubdivisionExterior.ElementLuminanceThreshold;
            double interiorLuminanceThreshold = Radiosity.AdaptiveSubdivisionInterior.ElementLuminanceThreshold;
            bool adaptiveExteriorSubdivisionEnabled = Radiosity.AdaptiveSubdivisionExterior.Enabled;
            bool adaptiveInteriorSubdivisionEnabled = Radiosity.AdaptiveSubdivisionInterior.Enabled;
            Helios.HeliosWrapper.GetAdaptiveSubdivisionParameters(ref maximumExteriorSubdivisionLevel, ref maximumInteriorSubdivisionLevel, ref exteriorMinimumElementArea, ref interiorMinimumElementArea, ref exteriorLuminanceThreshold, ref interiorLuminanceThreshold, ref adaptiveExteriorSubdivisionEnabled, ref adaptiveInteriorSubdivisionEnabled);
            Radiosity.AdaptiveSubdivisionExterior.MaximumSubdivisionLevel = maximumExteriorSubdivisionLevel;
            Radiosity.AdaptiveSubdivisionInterior.MaximumSubdivisionLevel = maximumInteriorSubdivisionLevel;
            Radiosity.AdaptiveSubdivisionExterior.MinimumElementArea = exteriorMinimumElementArea;
            Radiosity.AdaptiveSubdivisionInterior.MinimumElementArea = interiorMinimumElementArea;
            Radiosity.AdaptiveSubdivisionExterior.ElementLuminanceThreshold = exteriorLuminanceThreshold;
            Radiosity.AdaptiveSubdivisionInterior.ElementLuminanceThreshold = interiorLuminanceThreshold;
            Radiosity.AdaptiveSubdivisionExterior.Enabled = adaptiveExteriorSubdivisionEnabled;
            Radiosity.AdaptiveSubdivisionInterior.Enabled = adaptiveInteriorSubdivisionEnabled;
            Radiosity.MinimumDirectIlluminance = Helios.HeliosWrapper.MinimumDirectIlluminance;
            Radiosity.Meshing.CoplanarMerging = Helios.HeliosWrapper.CoplanarMergingEnabled;
            MeshLevelModifier patchLevel = Radiosity.Meshing.PatchLevel;
            MeshLevelModifier elementLevel = Radiosity.Meshing.ElementLevel;
            MeshLevelModifier daylightTransitionPatchLevel = Radiosity.Meshing.DaylightTransitionPatchLevel;
            Helios.HeliosWrapper.GetMeshLevelModifiers(ref patchLevel, ref elementLevel, ref daylightTransitionPatchLevel);
            Radiosity.Meshing.PatchLevel = patchLevel;
            Radiosity.Meshing.ElementLevel = elementLevel;
            Radiosity.Meshing.DaylightTransitionPatchLevel = daylightTransitionPatchLevel;
            double maximumFaceAspectRatio = Radiosity.Meshing.MaximumFaceAspectRatio;
            double maximumFacePlanarTolerance = Radiosity.Meshing.MaximumFacePlanarTolerance;
            double minimumFaceArea = Radiosity.Meshing.MinimumFaceArea;
            double minimumFaceDimension = Radiosity.Meshing.MinimumFaceDimension;
            Helios.HeliosWrapper.GetMeshParameters(ref maximumFaceAspectRatio, ref maximumFacePlanarTolerance, ref minimumFaceArea, ref minimumFaceDimension);
            Radiosity.Meshing.MaximumFaceAspectRatio = maximumFaceAspectRatio;
            Radiosity.Meshing.MaximumFacePlanarTolerance = maximumFacePlanarTolerance;
            Radiosity.Meshing.MinimumFaceArea = minimumFaceArea;
            Radiosity.Meshing.MinimumFaceDimension = minimumFaceDimension;
            LuminaireSubdivisionLevel luminaireSubdivisionLevel = Radiosity.Meshing.LuminaireSubdivisionLevel;
            bool luminaireSubdivisionEnabled = Radiosity.Meshing.LuminaireSubdivisionEnabled;
            Helios.HeliosWrapper.GetLuminaireSubdivisionModifiers(ref luminaireSubdivisionLevel, ref luminaireSubdivisionEnabled);
            Radiosity.Meshing.LuminaireSubdivisionLevel = luminaireSubdivisionLevel;
            Radiosity.Meshing.LuminaireSubdivisionEnabled = luminaireSubdivisionEnabled;
        }
        /// <summary>
        /// Pushes the Radiosity settings into the wrapper, mirroring GetRadiosityParameters.
        /// </summary>
        private void SetRadiosityParameters()
        {
            Helios.HeliosWrapper.SetRadiosityParameters(Radiosity.AmbientExitance, Radiosity.AmbientExitanceLevel, Radiosity.AmbientExitanceBleed, Radiosity.PositiveOvershoot, Radiosity.SecondarySources.Enabled, Radiosity.SecondarySources.Threshold, Radiosity.TransitionSurfaceColorBleedEnabled);
            Helios.HeliosWrapper.SetAdaptiveSubdivisionParameters(Radiosity.AdaptiveSubdivisionExterior.MaximumSubdivisionLevel, Radiosity.AdaptiveSubdivisionInterior.MaximumSubdivisionLevel, Radiosity.AdaptiveSubdivisionExterior.MinimumElementArea, Radiosity.AdaptiveSubdivisionInterior.MinimumElementArea, Radiosity.AdaptiveSubdivisionExterior.ElementLuminanceThreshold, Radiosity.AdaptiveSubdivisionInterior.ElementLuminanceThreshold, Radiosity.AdaptiveSubdivisionExterior.Enabled, Radiosity.AdaptiveSubdivisionInterior.Enabled);
            Helios.HeliosWrapper.MinimumDirectIlluminance = Radiosity.MinimumDirectIlluminance;
            Helios.HeliosWrapper.CoplanarMergingEnabled = Radiosity.Meshing.CoplanarMerging;
            // The daylight transition patch level is passed by ref. Whatever value the wrapper
            // leaves in it is written back, so the managed setting matches what the wrapper holds.
            MeshLevelModifier daylightTransitionPatchLevel = Radiosity.Meshing.DaylightTransitionPatchLevel;
            Helios.HeliosWrapper.SetMeshLevelModifiers(Radiosity.Meshing.PatchLevel, Radiosity.Meshing.ElementLevel, ref daylightTransitionPatchLevel);
            Radiosity.Meshing.DaylightTransitionPatchLevel = daylightTransitionPatchLevel;
            Helios.HeliosWrapper.SetMeshParameters(Radiosity.Meshing.MaximumFaceAspectRatio, Radiosity.Meshing.MaximumFacePlanarTolerance, Radiosity.Meshing.MinimumFaceArea, Radiosity.Meshing.MinimumFaceDimension);
            Helios.HeliosWrapper.SetLuminaireSubdivisionModifiers(Radiosity.Meshing.LuminaireSubdivisionLevel, Radiosity.Meshing.LuminaireSubdivisionEnabled);
        }
        /// <summary>
        /// Copies the wrapper's current display settings onto the display. Maximum luminance is
        /// converted to cd/m², while maximum illuminance is copied as returned.
        /// </summary>
        private void GetDisplayParameters(DisplayParameters display)
        {
            display.Environment = Helios.HeliosWrapper.DisplayEnvironment;
            display.Color = Helios.HeliosWrapper.DisplayColor;
            display.Exposure = Helios.HeliosWrapper.DisplayExposure;
            display.Gamma = Helios.HeliosWrapper.DisplayGamma;
            display.ColorTemperature = Helios.HeliosWrapper.DisplayCorelatedColorTemperature;
            display.MaximumLuminance = ValrefenUnitConversion.ToCandelaPerSquareMeter(Helios.HeliosWrapper.MaximumDisplayLuminance);
            display.MaximumIlluminance = Helios.HeliosWrapper.MaximumDisplayIlluminance;
        }
    }
}
