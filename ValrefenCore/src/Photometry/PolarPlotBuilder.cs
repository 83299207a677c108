/*
 * Renders photometric intensity data as a square polar-plot image. CreateImage fills a white
 * canvas, and DrawPolarBackground adds grey rings, radial lines and optional ring labels. Then one
 * curve is drawn for each configured horizontal angle, followed by one for each configured
 * vertical angle. Each curve samples intensity at 1-degree steps plus the photometry's measured
 * angles, and maps every sample to a screen point whose distance from the centre is scaled by
 * PlotSettings.PlotExtents. The points are joined with line segments. Background and curves share
 * one centre and radius derived from ImageSettings, and optional curve labels go into twelve
 * screen slots tracked in instance state, so each slot is used at most once per builder.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using SixLabors.ImageSharp;
using SixLabors.ImageSharp.Drawing;
using SixLabors.ImageSharp.Drawing.Processing;
using SixLabors.ImageSharp.PixelFormats;
using SixLabors.ImageSharp.Processing;

namespace Valrefen.Core.Photometry
{
    [ImmutableObject(true)]
    public class PolarPlotBuilder
    {
        /// <summary>
        /// Label slots (values from PossibleLabelPositionAngles) already taken by an earlier curve.
        /// DrawPolarCurve fills this set and it is never cleared, so it spans every curve of one
        /// image. A second CreateImage call on the same builder therefore starts with those slots
        /// already taken.
        /// </summary>
        private readonly HashSet<double> ExistingLabelPositionAngles = new HashSet<double>();

        /// <summary>
        /// Candidate label directions in screen degrees, 22.5 apart, with the multiples of 90
        /// absent. GetLabelAngle maps each one back to the swept curve angle that is drawn in that
        /// direction.
        /// </summary>
        private readonly HashSet<double> PossibleLabelPositionAngles = new HashSet<double>()
        {
            22.5,
            45.0,
            67.5,
            112.5,
            135.0,
            157.5,
            202.5,
            225.0,
            247.5,
            292.5,
            315.0,
            337.5
        };

        public PolarPlotBuilder(PhotometricData photometry, PolarPlotSettings plotSettings, PolarPlotImageSettings imageSettings)
        {
            Photometry = photometry;
            PlotSettings = plotSettings;
            ImageSettings = imageSettings;
        }

        public PhotometricData Photometry { get; }

        public PolarPlotSettings PlotSettings { get; }

        public PolarPlotImageSettings ImageSettings { get; }

        /// <summary>
        /// Builds a new ImageSize-by-ImageSize image and sets the background before any drawing, so
        /// rings and curves land on white. One default GraphicsOptions is created here and passed
        /// to every drawing helper.
        /// </summary>
        public Image<Rgba32> CreateImage()
        {
            //Create image
            var image = new Image<Rgba32>(ImageSettings.ImageSize, ImageSettings.ImageSize);

            //Mutate (paint) the image
            image.Mutate(q =>
            {
                q.BackgroundColor(Color.White);
            });

            var g = new GraphicsOptions();
            DrawPolarPlot(image, g);

            return image;
        }

        private void DrawPolarPlot(Image<Rgba32> image, GraphicsOptions g)
        {
            // The background goes first so the curves paint over the rings and radial lines.
            DrawPolarBackground(image, g);

            // HorizontalAngleColors is read with the same index as HorizontalAngles, so it needs
            // at least as many entries; a shorter colour list throws once i passes its end.
            for (var i = 0; i < PlotSettings.HorizontalAngles.Length; i++)
            {
                //Create and draw polar curve (horizontal angle curves are drawn first)
                var pointsAndLabelsColor = new Color(PlotSettings.HorizontalAngleColors[i].ToRgba32());

                //Create opaque style
                var pen = Pens.Solid(pointsAndLabelsColor, 1f);

                //Draw polar curve
                DrawPolarCurve(image, g, pen, pointsAndLabelsColor, PlotSettings.HorizontalAngles[i], PolarPlotCurveMode.HorizontalAngle);
            }

            // Same index pairing as above: VerticalAngleColors must be at least as long as
            // VerticalAngles. These curves come last, so they sit on top where curves cross.
            for (var i = 0; i < PlotSettings.VerticalAngles.Length; i++)
            {
                //Create and draw polar curve (vertical angle curves are drawn last)
                var pointsAndLabelsColor = new Color(PlotSettings.VerticalAngleColors[i].ToRgba32());

                //Create opaque style
                var pen = Pens.Solid(pointsAndLabelsColor, 1f);

                //Draw polar curve
                DrawPolarCurve(image, g, pen, pointsAndLabelsColor, PlotSettings.VerticalAngles[i], PolarPlotCurveMode.VerticalAngle);
            }
        }

        /// <summary>
        /// Draws the rings first while collecting their labels, then the radial lines, and only
        /// then the labels, so the text sits over both.
        /// </summary>
        private void DrawPolarBackground(Image<Rgba32> image, GraphicsOptions g)
        {
            var pen = Pens.Solid(new Rgba32(0.8f, 0.8f, 0.8f), 1);
            // PlotSize already excludes the margin on both sides. With the default 400-pixel image
            // and margin 4, the plot is 392 wide and this radius is 196.
            var polarPlotRadius = ImageSettings.PlotSize / 2.0;

            // Centre of the plot in pixel coordinates. DrawPolarCurve computes the same point, so
            // curves and background line up.
            var center = new Vector3(
            polarPlotRadius + ImageSettings.Margin,
            polarPlotRadius + ImageSettings.Margin,
            0.0);

            //Draw the polar rings
            var labels = new List<string>();
            var labelPositions = new List<Vector3>();
            // Rings run from 1 to BackgroundRingsCount, so the outermost ring sits at the full
            // plot radius and no ring has radius zero.
            for (var ringIndex = 1; ringIndex <= ImageSettings.BackgroundRingsCount; ringIndex++)
            {
                DrawRing(image, g, polarPlotRadius, ringIndex, center, pen, ref labels, ref labelPositions);
            }

            //Draw the background lines
            var backgroundLines = new List<LineSegment3>();
            // The loop includes 360, so the 0-degree line is drawn twice; with the default
            // increment of 10 it adds 37 segments. The increment must be positive or the loop
            // never ends.
            for (double angle = 0.0; angle <= 360.0; angle += ImageSettings.BackgroundAngleIncrement)
            {
                var radius1 = angle % 90.0 == 0.0 ? 0.0 : ((double)polarPlotRadius / ImageSettings.BackgroundRingsCount);
                var radius2 = polarPlotRadius;

                // Angles are measured from the positive x axis. Because image y points down, +sin
                // here turns positive angles clockwise on screen.
                var direction = new Vector3(Math.Cos(ValrefenUnitConversion.ToRadians(angle)), Math.Sin(ValrefenUnitConversion.ToRadians(angle)), 0.0);

                backgroundLines.Add(
                    new LineSegment3(
                        center + (direction * radius1),
                        center + (direction * radius2)));
            }

            DrawLines(image, g, pen, backgroundLines);

            //Draw the background labels
            if (ImageSettings.ShowBackgroundLabels)
            {
                var labelColor = (Color)new Rgba32(0.6f, 0.6f, 0.6f, 1f);

                //Draw the labels
                DrawLabels(image, g, labelColor, labels, labelPositions);
            }
        }

        /// <summary>
        /// Draws ring number ringIndex as a circle of radius baseRadius * ringIndex /
        /// BackgroundRingsCount around the centre. It appends the ring's label and label position
        /// to the caller's lists in matching order. The label value is PlotExtents scaled the same
        /// way, e.g. extents 1000 with 4 rings gives 250, 500, 750 and 1000. The position is the
        /// top of the ring, since subtracting UnitY moves up in image coordinates.
        /// </summary>
        private void DrawRing(
            Image<Rgba32> image,
            GraphicsOptions g,
            double baseRadius,
            int ringIndex,
            Vector3 center,
            Pen pen,
            ref List<string> labels,
            ref List<Vector3> labelPositions)
        {
            //Get the radius
            var radius = baseRadius * ringIndex / ImageSettings.BackgroundRingsCount;

            //Make the ring
            var circle = new SixLabors.Shapes.EllipsePolygon(
                center.ToPointF(),
                new SixLabors.Primitives.SizeF((float)(2.0 * radius), (float)(2.0 * radius)));

            var options = new DrawingOptions();
            options.GraphicsOptions = g;

            var collection = new PathCollection(circle);

            //Draw the ring
            image.Mutate(q => q.Draw(pen, collection));

            //Set the label
            labels.Add((PlotSettings.PlotExtents * ringIndex / ImageSettings.BackgroundRingsCount).ToNumericString());

            //Set the label position
            labelPositions.Add(center - (Vector3.UnitY * radius));
        }

        /// <summary>
        /// Plots one curve for a fixed inputAngle. In HorizontalAngle mode the swept angle is the
        /// second Coordinate argument, and in VerticalAngle mode the first. Each swept angle
        /// becomes a point at a distance proportional to intensity. All points form one polyline,
        /// only measured angles also get a marker, and at most one label slot is normally claimed.
        /// </summary>
        private void DrawPolarCurve(Image<Rgba32> image, GraphicsOptions g, Pen pen, Color pointsAndLabelsColor, double inputAngle, PolarPlotCurveMode mode)
        {
            var type = Photometry.PhotometricType;
            var polarPlotRadius = ImageSettings.PlotSize / 2.0;

            var center = new Vector3(
                polarPlotRadius + ImageSettings.Margin,
                polarPlotRadius + ImageSettings.Margin,
                0.0);

            //Get the angles
            var minAngle = GetMinCurveAngle(mode, type);
            var maxAngle = GetMaxCurveAngle(mode, type);

            var angleIncrement = 1.0;

            // Number of 1-degree samples including both ends: -180..180 gives 361, type A/B
            // vertical -90..90 gives 181, and type C vertical 0..360 gives 361.
            var count = Convert.ToInt32((maxAngle - minAngle) / angleIncrement + 1);
            // Samples are built as index * step + min rather than by repeated addition, so
            // rounding does not accumulate.
            var angles = Enumerable.Range(0, count).Select((q, i) => (i * angleIncrement) + minAngle).ToList();

            // The photometry's measured angles on the swept axis: vertical angles for a
            // horizontal-angle curve, and horizontal angles for a vertical-angle curve.
            var specifiedAngles = GetSpecifiedAngles(mode);
            // Union drops duplicates, so a measured angle that falls on the 1-degree grid is
            // sampled once, and sorting keeps the polyline in sweep order. Measured angles outside
            // min..max are kept as well.
            angles = angles.Union(specifiedAngles).OrderBy(q => q).ToList();

            var points = new List<Vector3>();
            var visiblePoints = new List<Vector3>();

            var labels = new List<string>();
            var labelPositions = new List<Vector3>();

            var doneLabel = false;
            // Swept angle of the previous sample. It is null on the first sample, so a label needs
            // a previous point to bracket a crossing.
            double? lastAngle = null;
            foreach (var angle in angles)
            {
                var photometricCoordinate = GetPhotometricCoordinate(inputAngle, angle, mode, type);
                var intensity = this.Photometry.Intensity(photometricCoordinate);

                // Radius is scaled to PlotExtents, so the curve matches the ring labels; a
                // PlotExtents of zero gives a non-finite radius.
                var radius = polarPlotRadius * (intensity / PlotSettings.PlotExtents);
                // Turns the swept angle into a screen angle. For type A/B and for type C
                // horizontal mode, a swept angle of 0 becomes -90, giving direction (0, 1), which
                // points down the image.
                var modifiedAngle = GetModifiedAngle(angle, mode, type);

                // The sine is negated because image y grows downward, so positive screen angles
                // open counterclockwise. Example: modified angle 45 and radius 98 put the point
                // about 69 pixels right of and 69 above the centre.
                var direction = new Vector3(Math.Cos(ValrefenUnitConversion.ToRadians(modifiedAngle)), -Math.Sin(ValrefenUnitConversion.ToRadians(modifiedAngle)), 0.0);
                var point3D = center + (radius * direction);

                points.Add(point3D);

                // Only measured angles get a marker; the 1-degree samples between them only shape
                // the line.
                if (specifiedAngles.Contains(angle))
                {
                    visiblePoints.Add(point3D);
                }

                //Set label only when the curve passes an angle which is a multiple of 22.5 (excluding multiples of 90)
                if (ImageSettings.ShowCurveLabels)
                {
                    if (!doneLabel)
                    {
                        if (lastAngle != null)
                        {
                            // Samples with a radius of zero or below place no label, since a zero
                            // radius would put it at the centre.
                            if (radius > 0.0)
                            {
                                // Checks every free slot. A slot is taken when the step from
                                // lastAngle to angle brackets its curve angle, inclusive at both
                                // ends.
                                foreach (var possibleAngle in PossibleLabelPositionAngles)
                                {
                                    if (!ExistingLabelPositionAngles.Contains(possibleAngle))
                                    {
                                        // Inverse of GetModifiedAngle: adding 90 turns screen slot
                                        // 45 into swept angle 135, whose modified angle is 45
                                        // again. The label therefore lands on the curve in that
                                        // slot's screen direction.
                                        var labelAngle = GetLabelAngle(possibleAngle, mode, type);

                                        if (lastAngle <= labelAngle && angle >= labelAngle)
                                        {
                                            //Set the label
                                            var label = GetLabelText(inputAngle, mode, type);
                                            labels.Add(label);

                                            //Set the label position
                                            labelPositions.Add(point3D);

                                            // Claims the slot for the whole builder and stops
                                            // labelling on later samples of this curve. The inner
                                            // loop still finishes, so any other free slot
                                            // bracketed by this same step is claimed too.
                                            ExistingLabelPositionAngles.Add(possibleAngle);
                                            doneLabel = true;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                lastAngle = angle;
            }

            var curve = new LineString3(points);

            //Create the labels
            if (ImageSettings.ShowCurveLabels)
            {
                //Draw the labels
                DrawLabels(image, g, pointsAndLabelsColor, labels, labelPositions);
            }

            // Lines and markers are drawn after the labels, so they paint over label text where
            // they overlap.
            DrawLines(image, g, pen, curve.Segments);
            // Markers use point radius 2 and the curve's own colour.
            DrawPoints(image, g, 2, pointsAndLabelsColor, visiblePoints);
        }

        /// <summary>
        /// Start of the sweep for a curve. Types A and B share ranges, and type C sweeps its
        /// vertical curve over a full circle from 0. An unknown mode or type throws
        /// ArgumentException, as in the other mode/type switches below.
        /// </summary>
        private static double GetMinCurveAngle(PolarPlotCurveMode mode, PhotometricType type)
        {
            switch (type)
            {
                case PhotometricType.TypeB:
                case PhotometricType.TypeA:
                    switch (mode)
                    {
                        case PolarPlotCurveMode.HorizontalAngle:
                            return -180.0;

                        case PolarPlotCurveMode.VerticalAngle:
                            return -90.0;

                        default:
                            throw new ArgumentException("Invalid plot curve mode.");
                    }

                case PhotometricType.TypeC:
                    switch (mode)
                    {
                        case PolarPlotCurveMode.HorizontalAngle:
                            return -180.0;

                        case PolarPlotCurveMode.VerticalAngle:
                            return 0.0;

                        default:
                            throw new ArgumentException("Invalid plot curve mode.");
                    }

                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
        }

        /// <summary>
        /// End of the sweep, paired with GetMinCurveAngle: 180 for horizontal mode, 90 for A/B
        /// vertical mode and 360 for type C vertical mode.
        /// </summary>
        private static double GetMaxCurveAngle(PolarPlotCurveMode mode, PhotometricType type)
        {
            switch (type)
            {
                case PhotometricType.TypeB:
                case PhotometricType.TypeA:
                    switch (mode)
                    {
                        case PolarPlotCurveMode.HorizontalAngle:
                            return 180.0;

                        case PolarPlotCurveMode.VerticalAngle:
                            return 90.0;

                        default:
                            throw new ArgumentException("Invalid polar plot curve mode.");
                    }

                case PhotometricType.TypeC:
                    switch (mode)
                    {
                        case PolarPlotCurveMode.HorizontalAngle:
                            return 180.0;

                        case PolarPlotCurveMode.VerticalAngle:
                            return 360.0;

                        default:
                            throw new ArgumentException("Invalid polar plot curve mode.");
                    }

                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
        }

        /// <summary>
        /// Returns a new HashSet holding a copy of the measured angles, so the per-sample Contains
        /// checks are hash lookups.
        /// </summary>
        private HashSet<double> GetSpecifiedAngles(PolarPlotCurveMode mode)
        {
            switch (mode)
            {
                case PolarPlotCurveMode.HorizontalAngle:
                    return new HashSet<double>(Photometry.VerticalAnglesFullSet);

                case PolarPlotCurveMode.VerticalAngle:
                    return new HashSet<double>(Photometry.HorizontalAnglesFullSet);

                default:
                    throw new ArgumentException("Invalid polar plot curve mode.");
            }
        }

        /// <summary>
        /// The fixed input angle goes first for a horizontal-angle curve and second for a
        /// vertical-angle curve; the photometric type is passed through unchanged.
        /// </summary>
        private static Coordinate GetPhotometricCoordinate(double inputAngle, double angle, PolarPlotCurveMode mode, PhotometricType type)
        {
            switch (mode)
            {
                //for both type C and non type C
                case PolarPlotCurveMode.HorizontalAngle:
                    return new Coordinate(inputAngle, angle, type);

                //for both type C and non type C
                case PolarPlotCurveMode.VerticalAngle:
                    return new Coordinate(angle, inputAngle, type);

                default:
                    throw new ArgumentException("Invalid polar plot curve mode.");
            }
        }

        /// <summary>
        /// Converts a swept angle to the screen angle used for the direction. For type A/B and type
        /// C horizontal mode it subtracts 90 before bounding, turning the sweep a quarter turn.
        /// Type C vertical angles are used as they are, so 0 points right.
        /// </summary>
        private static double GetModifiedAngle(double angle, PolarPlotCurveMode mode, PhotometricType type)
        {
            switch (type)
            {
                case PhotometricType.TypeB:
                case PhotometricType.TypeA:
                    switch (mode)
                    {
                        case PolarPlotCurveMode.HorizontalAngle:
                            return (angle - 90.0).BoundAngleDegrees(-180.0, 180.0, 360.0);

                        case PolarPlotCurveMode.VerticalAngle:
                            return (angle - 90.0).BoundAngleDegrees(-180.0, 180.0, 360.0);

                        default:
                            throw new ArgumentException("Invalid plot curve mode.");
                    }

                case PhotometricType.TypeC:
                    switch (mode)
                    {
                        case PolarPlotCurveMode.HorizontalAngle:
                            return (angle - 90.0).BoundAngleDegrees(0.0, 360.0, 360.0);

                        case PolarPlotCurveMode.VerticalAngle:
                            return angle;

                        default:
                            throw new ArgumentException("Invalid plot curve mode.");
                    }

                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
        }

        /// <summary>
        /// Mirrors GetModifiedAngle with +90 instead of -90 and the same bounds, so the two shifts
        /// cancel.
        /// </summary>
        private static double GetLabelAngle(double angle, PolarPlotCurveMode mode, PhotometricType type)
        {
            switch (type)
            {
                case PhotometricType.TypeB:
                case PhotometricType.TypeA:
                    switch (mode)
                    {
                        case PolarPlotCurveMode.HorizontalAngle:
                            return (angle + 90.0).BoundAngleDegrees(-180.0, 180.0, 360.0);

                        case PolarPlotCurveMode.VerticalAngle:
                            return (angle + 90.0).BoundAngleDegrees(-180.0, 180.0, 360.0);

                        default:
                            throw new ArgumentException("Invalid plot curve mode.");
                    }

                case PhotometricType.TypeC:
                    switch (mode)
                    {
                        case PolarPlotCurveMode.HorizontalAngle:
                            return (angle + 90.0).BoundAngleDegrees(0.0, 360.0, 360.0);

                        case PolarPlotCurveMode.VerticalAngle:
                            return angle;

                        default:
                            throw new ArgumentException("Invalid plot curve mode.");
                    }

                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
        }

        /// <summary>
        /// Label text for a curve: the input angle with H or V appended.
        /// </summary>
        private static string GetLabelText(double angle, PolarPlotCurveMode mode, PhotometricType type)
        {
            switch (type)
            {
                case PhotometricType.TypeB:
                case PhotometricType.TypeA:
                    switch (mode)
                    {
                        case PolarPlotCurveMode.HorizontalAngle:
                            return $"{angle}H";

                        case PolarPlotCurveMode.VerticalAngle:
                            return $"{angle}V";

                        default:
                            throw new ArgumentException("Invalid plot curve mode.");
                    }

                case PhotometricType.TypeC:
                    switch (mode)
                    {
                        case PolarPlotCurveMode.HorizontalAngle:
                            // Names the input plane and the plane opposite it. For input 30, "30-"
                            // is followed by 210 bounded to 0..360 and then "H".
                            return $"{angle}-{(angle + 180.0).BoundAngleDegrees(0.0, 360.0, 360.0)}H";

                        case PolarPlotCurveMode.VerticalAngle:
                            return $"{angle}V";

                        default:
                            throw new ArgumentException("Invalid plot curve mode.");
                    }

                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
        }

        #region Shapes

        /// <summary>
        /// Each segment becomes its own two-point path, and all paths reach the image in one Draw
        /// call with the shared graphics options.
        /// </summary>
        private static void DrawLines(Image<Rgba32> image, GraphicsOptions g, Pen pen, IEnumerable<LineSegment3> lines)
        {
            var options = new DrawingOptions();
            options.GraphicsOptions = g;

            var allLines = lines.Select(x => new LinearLineSegment(x.P1.ToPointF().ToPointF(), x.P2.ToPointF().ToPointF())).ToArray();

            var polylines = allLines.Select(l => new Path(l)).ToArray();
            var collection = new PathCollection(polylines);

            image.Mutate(q => q.Draw(options, pen, collection));
        }

        /// <summary>
        /// Fills a small block around each point with PutBlock. The trailing ToList forces the lazy
        /// Select to run; without it nothing would be drawn.
        /// </summary>
        private static void DrawPoints(Image<Rgba32> image, GraphicsOptions g, int pointRadius, Color pointColor, IEnumerable<Vector3> points)
        {
            var options = new DrawingOptions();
            options.GraphicsOptions = g;

            points.Select(p => PutBlock(image, (int)(p.X + pointRadius), (int)(p.Y + pointRadius), (int)(p.X - pointRadius), (int)(p.Y - pointRadius), pointColor)).ToList();
        }

        /// <summary>
        /// Fills a rectangle with corner (x, y) whose width and height are xx - x + 1 and yy - y +
        /// 1, treating (xx, yy) as an inclusive end corner. For example, x 10 and xx 14 give width
        /// 5. Returns the same image it was given.
        /// </summary>
        public static Image<Rgba32> PutBlock(Image<Rgba32> image, int x, int y, int xx, int yy, Color blockColor)
        {
            var selectionRectangle = new RectangleF(x, y, (xx - x) + 1, (yy - y) + 1);
            image.Mutate(i => i.Fill(blockColor, selectionRectangle));

            return image;
        }

        /// <summary>
        /// labels and labelPositions are parallel lists: each label is drawn at the position with
        /// the same index, so positions need at least as many entries.
        /// </summary>
        private void DrawLabels(Image<Rgba32> image, GraphicsOptions g, Color color, IReadOnlyList<string> labels, IReadOnlyList<Vector3> labelPositions)
        {
            // The font is created once per call and reused for every label.
            var font = ImageSettings.LabelFont.CreateFont();

            for (var i = 0; i < labels.Count; i++)
            {
                // Mutate runs the lambda at once, so capturing the loop variable i reads the
                // current index.
                image.Mutate(q => q.DrawText(labels[i], font, color, new PointF((float)labelPositions[i].X, (float)labelPositions[i].Y)));
            }
        }

        /// <summary>
        /// Which angle a curve holds fixed. HorizontalAngle curves keep one of
        /// PlotSettings.HorizontalAngles and sweep the other axis; VerticalAngle curves keep one of
        /// VerticalAngles.
        /// </summary>
        private enum PolarPlotCurveMode
        {
            HorizontalAngle,
            VerticalAngle
        }

        #endregion
    }
}
