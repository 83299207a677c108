using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using Valrefen.Core;

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    /// Creates color-map legend overlays.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class ColorMapLegend
    {
        /// <summary>
        /// Creates a color map legend overlay with no color map.
        /// </summary>
        /// <param name="textLines">Text to put in the overlay.</param>
        /// <param name="textStyle">Style to use for the text.</param>
        /// <param name="equalSpacing">True to give numeric values equal spacing in the legend, false to space them according
        /// to value.</param>
        /// <param name="backgroundColor">Color to use for the background.</param>
        /// <returns>Overlay with color map legend.</returns>
        public static Overlay CreateOverlay(IList<string> textLines, TextStyle textStyle, bool equalSpacing, Color4 backgroundColor)
        {
            // Falls back to two-digit significant precision; with no map only the text lines are
            // drawn.
            return CreateOverlay(textLines, textStyle, null, DisplayPrecisionMode.SignificantFigures, 2, equalSpacing, backgroundColor);
        }

        /// <summary>
        /// Creates a color map legend overlay.
        /// </summary>
        /// <param name="textLines">Text to put in the overlay.</param>
        /// <param name="textStyle">Style to use for the text.</param>
        /// <param name="map">Color map to use to create the legend.</param>
        /// <param name="precisionMode">Precision mode to use to format numbers.</param>
        /// <param name="precision">Precision of numbers once formatted.</param>
        /// <param name="equalSpacing">True to give numeric values equal spacing in the legend, false to space them according
        /// to value.</param>
        /// <param name="backgroundColor">Color to use for the background.</param>
        /// <returns>Overlay with color map legend.</returns>
        public static Overlay CreateOverlay(IList<string> textLines, TextStyle textStyle, ValueColorMap? map,
            DisplayPrecisionMode precisionMode, int precision, bool equalSpacing, Color4 backgroundColor)
        {
            var renderer = CreateRenderer(textLines, textStyle, map, precisionMode, precision, equalSpacing, backgroundColor);

            return new Overlay(renderer);
        }

        private static Renderer CreateRenderer(IList<string> textLines, TextStyle textStyle, ValueColorMap? map,
            DisplayPrecisionMode precisionMode, int precision, bool equalSpacing, Color4 backgroundColor)
        {
            // Content is laid out in a unit box one unit wide; the overlay scale factor and
            // viewport sizing decide its size on screen.
            var drawable = new Renderer("Color Map Legend");

            // Styles
            const int size = 1;

            // With size 1 the bar is 0.04 units tall, and the label font is three quarters of
            // that, 0.03.
            const double scaleBarHeight = size / 25.0;

            const string textStyleName = "Color Map Legend";
            var mapTextStyle = textStyle.WithFont(textStyle.Font.WithSize((float) (scaleBarHeight * 0.75)));
            drawable.AddTextStyle(textStyleName, mapTextStyle);

            const double lineSpacingScalar = 1.2;
            var lineSpacing = mapTextStyle.Font.Size * lineSpacingScalar;

            // Labels sit above the bar with a gap equal to the extra line spacing: 0.04 + 0.03 *
            // 0.2 = 0.046.
            var baseOfText = scaleBarHeight + mapTextStyle.Font.Size * (lineSpacingScalar - 1.0);
            if (map == null)
            {
                // Without a bar the first text line starts 0.048 up, so the lines above still
                // clear the bar's space.
                baseOfText = scaleBarHeight * lineSpacingScalar;
            }
            else
            {
                // If the map has only a single value then it must be remapped to have at least two values.
                if (map.Values.Count() < 2)
                {
                    // Width and position divide by the last index, so fewer than two values would
                    // divide by zero.
                    map = map.Remap(2);
                }

                // Put in the color scale bar.
                var squares = new List<Surface3>();

                var lastIndex = map.Values.Count() - 1;

                for (var index = 0; index <= lastIndex; ++index)
                {
                    var value = map.Values[index];

                    // The wrapped next value is only used for segments before the last index; at
                    // the last index the width is computed but not drawn.
                    var nextValue = map.Values.CircularItem(index + 1);

                    var color = map.Colors[index];

                    var nextColor = map.Colors.CircularItem(index + 1);

                    // With five values and equal spacing each segment is 0.25 wide; a zero value
                    // range gives a single full-width segment rather than dividing by zero.
                    var width = equalSpacing ? size / (double) lastIndex
                        : map.ValueRange == 0 ? size
                            : size * (nextValue - value) / map.ValueRange;

                    var left = equalSpacing ? size * index / (double) lastIndex
                        : map.ValueRange == 0 ? 0
                            : size * (value - map.MinimumValue) / map.ValueRange;

                    // N values give N - 1 rectangles, one between each pair of neighbouring
                    // values.
                    if (index < lastIndex)
                    {
                        // Corner colours follow the rectangle's vertex order; when not flat shaded
                        // the right edge takes the next colour so the bar shades smoothly.
                        Polygon3 square = Polygon3.CreateRectangle(new Vector3(left, 0.0, 0.0), width, scaleBarHeight).WithColors(new[]
                            {
                                map.FlatShaded ? color : color, map.FlatShaded ? color : nextColor,
                                map.FlatShaded ? color : nextColor, map.FlatShaded ? color : color
                            }
                        );

                        squares.Add(new Surface3(square));
                    }

                    // Tick marks go only on inner boundaries, because the bar ends need none.
                    if (index > 0 && index < lastIndex)
                    {
                        var tickMarks = new LineString3(new[]
                        {
                            new Vector3(left, scaleBarHeight, 0.0), new Vector3(left, scaleBarHeight * 2.0 / 3.0, 0.0),
                        });

                        // On a grey scale the tick takes black or white in contrast to the local
                        // colour so it stays visible.
                        var tickMarkColor = map.IsGrayScale ? color.ContrastColorBlackOrWhite() : new Color4(0, 0, 0, 1);

                        // Each tick gets its own style name, so ticks with different colours do
                        // not share a style.
                        drawable.AddLines(tickMarks, $"TickColor_{index.ToString()}", new LineStyle(tickMarkColor, 2));
                    }

                    if (index >= 0 && index <= lastIndex)
                    {
                        // End labels use default formatting while inner labels use the requested
                        // precision, so the range limits show in full.
                        var text = new TextCell((index == 0 || index == lastIndex) ? value.ToNumericString() : value.ToNumericString(
                                precisionMode, precision),
                            textStyleName, Transform3.CreateTranslation(new Vector3(left, baseOfText, 0.0)),
                            new Vector2(0, 0), new Vector2(0, 0),
                            AlignVertical.Bottom, AlignHorizontal.Center);

                        drawable.AddText(text);
                    }
                }

                // All segments become one region, so the bar is added as a single surface entry.
                var scale = new Region3(squares);

                drawable.AddSurfaces(scale, "Scale",
                    new SurfaceStyle(SurfaceStyle.Visiblity.Front, SurfaceStyle.Visiblity.None));
            }

            // Put in the text lines.
            for (var index = 0; index <= textLines.Count - 1; ++index)
            {
                    // Lines are stacked upward from the bottom, so the last line sits lowest and
                    // the first line ends up on top.
                    var text = new TextCell(textLines[textLines.Count - 1 - index], textStyleName, Transform3.CreateTranslation(
                            new Vector3(0.0, baseOfText + (lineSpacing * (index + 1)), 0.0)),
                        new Vector2(0, 0), new Vector2(0, 0),
                        AlignVertical.Bottom, AlignHorizontal.Left);

                    drawable.AddText(text);
            }

            // The background spans the bar's width from its foot to the last text line, inside the
            // legend's box so the legend keeps its size, and lies just behind the bar and the text.
            var background = Polygon3.CreateRectangle(new Vector3(0.0, 0.0, -scaleBarHeight),
                size, baseOfText + lineSpacing * textLines.Count);
            drawable.AddSurfaces(new Surface3(background), "Background", new SurfaceStyle(backgroundColor));

            return drawable;
        }
    }
}
