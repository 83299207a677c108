/*
 * Renders annual daylight results at calculation points into an OpenGL view as marks, meter
 * indicators, labels, contours, isolines and spatial maps, and can also produce a bitmap of that
 * view. The public Draw selects the definitions and the result set for the chosen metric. The
 * private Draw builds a display style from the rendering settings, converts values to display
 * units and hands everything to a CalcPointsAndContoursRenderer that draws into a child renderer
 * attached to the given view. Image calls Draw and then renders off screen, framing the camera
 * itself when the settings carry no viewpoint.
 */
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Graphics;
using Valrefen.Graphics.OpenGL;
using System.Drawing;
using System.Linq;
using System.Runtime.Versioning;
using Color = System.Drawing.Color;
using Renderer = Valrefen.Graphics.OpenGL.Renderer;

namespace Valrefen.Helios
{
    [SupportedOSPlatform("windows")]
    public class AnnualDaylightCalcPointsAndContoursRenderer
    {
        /// <summary>
        /// Child renderer holding the latest drawing; Image zooms to its nodes, and each Draw
        /// cleans it up and replaces it.
        /// </summary>
        private Renderer Renderer;
        /// <summary>
        /// Created on the first Image call and reused by later calls.
        /// </summary>
        private OffScreenRenderer OffscreenRenderer;

        public AnnualDaylightCalcPointsAndContoursRenderer()
        {
        }

        /// <summary>
        /// The viewport starts at the origin, and the isometric viewpoint takes its aspect ratio,
        /// so an 800 by 400 size gives 2. Draw attaches its child renderer to the root renderer
        /// created here.
        /// </summary>
        public static ViewRenderer DefaultViewRenderer(Vector2 viewportSize)
        {
            var viewRenderer = new ViewRenderer();

            viewRenderer.DisplaySettings.BackgroundColor = Color.WhiteSmoke.ToColor4();

            viewRenderer.Viewport = new Viewport(0, 0, viewportSize.X, viewportSize.Y);

            viewRenderer.Viewpoint = new Viewpoint(ViewProjection.Isometric, viewRenderer.Viewport.AspectRatio);

            viewRenderer.Renderer = new Renderer("SpatialMapRenderer");

            return viewRenderer;
        }

        /// <summary>
        /// The caller's viewpoint is kept except for its aspect ratio, which is replaced by the
        /// viewport's so the projection matches the output size.
        /// </summary>
        public static ViewRenderer CustomViewRenderer(DisplaySettings settings, Viewpoint viewpoint, Vector2 viewportSize)
        {
            var viewRenderer = new ViewRenderer();

            viewRenderer.DisplaySettings = settings;

            viewRenderer.Viewport = new Viewport(0, 0, viewportSize.X, viewportSize.Y);

            viewRenderer.Viewpoint = viewpoint.WithAspectRatio(viewRenderer.Viewport.AspectRatio);

            viewRenderer.Renderer = new Renderer("SpatialMapRenderer");

            return viewRenderer;
        }

        public void Draw(ViewRenderer viewRenderer, AnnualDaylightResults results, AnnualDaylightResultsDisplaySettings settings)
        {
            Draw(viewRenderer, results, null, settings);
        }

        public void Draw(ViewRenderer viewRenderer, AnnualDaylightResults results, Definition definition, AnnualDaylightResultsDisplaySettings settings)
        {
            // Releases the previous child's resources before a new child takes its place.
            Renderer?.CleanUpResources();

            Renderer = new Renderer("AnnualDaylightCalcPointsAndContoursRenderer");

            // The child is attached before the metric check, so for DaylightMetric.None the call
            // ends with an empty child and no overlay.
            viewRenderer.Renderer.AddRenderer(Renderer);

            var metric = settings.Metric;

            if (metric == DaylightMetric.None) return;

            // A null definition covers every calc-point definition in the results; otherwise only
            // that one is drawn, and the statistics below are narrowed to its Id.
            var definitions = definition is null ? results.CalcPointsDefinitions : new DefinitionGroup(new[] { definition });

            var series = results.CalcPointsSeries;

            // SampleLevel reads results at settings.Sample for the mapped metric; any other metric
            // uses its temporal results.
            var resultGroup = metric == DaylightMetric.SampleLevel ? new ResultGroup(results.SampleResults(settings.Sample, metric.ToMetric())) : results.TemporalResults(metric);

            var valueUnits = metric.ValueUnits(); var displayUnits = metric.DisplayUnits(settings.IlluminanceUnits);

            Draw(definitions, series, resultGroup, valueUnits, displayUnits, settings);

            var statistics = definition is null ? results.StatisticResults(metric) : results.StatisticResults(metric, definition.Id);

            // Spatial statistics are assumed to be in lux and are shown in foot-candles.
            double spatial = statistics.Spatial.ConvertUnits(Units.Lux, Units.FootCandles);

            // Non-spatial metrics get a null suffix, which clears a suffix left by an earlier
            // call.
            string suffix = metric.IsSpatial() ? "    Spatial = " + spatial.ToNumericString() + " " + Units.FootCandles.Abbreviation() : null;

            settings.RenderingSettings.CalcPointsMetricSuffix = suffix;

            // Runs after the suffix is set so that the overlay labels include it.
            settings.RenderingSettings.AddLabelsAndColorScaleOverlay(viewRenderer);
        }

        private void Draw(DefinitionGroup definitions, SeriesGroup series, ResultGroup results, Units valueUnits, Units displayUnits, AnnualDaylightResultsDisplaySettings settings)
        {
            var displayParameters = settings.RenderingSettings;

            var showCalcPoints = displayParameters.CalcPoints; var showMarkPoints = displayParameters.ShowMarkPoints; var showMeterIndicators = displayParameters.ShowMeterIndicators; var showContours = displayParameters.ShowContours;

            var textStyle = new TextStyle(displayParameters.CalcPointsTextStyle, displayParameters.CalcPointsColor);

            int precision = displayParameters.CalcPointsPrecision; var precisionMode = displayParameters.CalcPointsPrecisionMode;

            // One size factor drives marks, meters and labels alike.
            double markSize = displayParameters.CalcPointsSizeFactor; double meterSize = displayParameters.CalcPointsSizeFactor; double labelSize = displayParameters.CalcPointsSizeFactor;

            var style = new CalcPointsDisplayStyle(textStyle, null, null, null, null, null, null, displayParameters.ContourStyles, showCalcPoints, showMarkPoints, true, showMeterIndicators, true, showContours, displayParameters.ShowIsolines, displayParameters.ShowSpatialMaps, markSize, meterSize, labelSize, null, AlignVertical.Center, AlignHorizontal.Center, precisionMode, precision);

            var renderer = new CalcPointsAndContoursRenderer(Renderer, style);

            // Values move from the metric's value units to the display units before drawing, so
            // the labels and the color scale show display units.
            results = new ResultGroup(results.Results.Select(r => r.ConvertUnits(valueUnits, displayUnits)));

            renderer.Draw(definitions, series, results);
        }

        public Bitmap Image(ViewRenderer viewRenderer, AnnualDaylightResults results, AnnualDaylightResultsDisplaySettings settings)
        {
            return Image(viewRenderer, results, null, settings);
        }

        public Bitmap Image(ViewRenderer viewRenderer, AnnualDaylightResults results, Definition definition, AnnualDaylightResultsDisplaySettings settings)
        {
            if (OffscreenRenderer is null)
            {
                OffscreenRenderer = new OffScreenRenderer();
            }

            // Must run first, because ZoomExtents below measures the nodes of the Renderer that
            // Draw creates.
            Draw(viewRenderer, results, definition, settings);

            var viewport = new Viewport(Vector2.Origin, settings.ImageSize);

            var viewpoint = settings.Viewpoint;

            if (viewpoint is null)
            {
                var regionSimpleDefinition = definition as SimpleDefinition;

                // For a SimpleDefinition the first region's unit normal is used; with no regions,
                // or with another definition type, it falls back to UnitZ, giving a camera
                // direction of (0, 0, -1).
                var forward = (definition is SimpleDefinition ? regionSimpleDefinition.Geometry.Regions.FirstOrDefault()?.UnitNormal : null) ?? Vector3.UnitZ;

                var direction = -forward;

                viewpoint = new Viewpoint (ViewProjection.Isometric, viewport.AspectRatio);

                viewpoint = viewpoint.WithCamera(new Camera(direction));

                viewpoint = viewpoint.ZoomExtents(viewport, Renderer.Nodes());
            }
            else
            {
                // A supplied viewpoint is not re-framed; only its aspect ratio follows the image
                // size.
                viewpoint = viewpoint.WithAspectRatio(viewport.AspectRatio);
            }

            return OffscreenRenderer.GenerateImage(viewRenderer, viewport, viewpoint);
        }
    }
}
