/*
 * Draws a polar intensity plot of photometric data into a square bitmap. CreateImage sets up a
 * high-quality Graphics surface and draws the background rings, spokes and ring labels. It then
 * draws one curve for each angle in PlotSettings.HorizontalAngles, followed by one for each angle
 * in PlotSettings.VerticalAngles. Each curve samples Photometry.Intensity at one-degree steps
 * merged with the data's measured angles, scales the result to PlotSettings.PlotExtents, and maps
 * the swept angle to a screen direction that depends on the photometric type. Curve labels take
 * free slots from a fixed set of candidate angles, tracked in a set that all curves of the builder
 * share.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Linq;
using System.Runtime.Versioning;
using Valrefen.Core;
using Valrefen.Core.Photometry;

namespace Valrefen.Graphics.Photometry;

using Graphics = System.Drawing.Graphics;

[SupportedOSPlatform("windows")]
[ImmutableObject(true)]
public class PolarPlotBuilder
{
    /// <summary>
    /// Selects which settings list supplies a curve's fixed angle, and with it which coordinate is
    /// held and which is swept.
    /// </summary>
    private enum PolarPlotCurveMode
    {
        HorizontalAngle,
        VerticalAngle,
    }

    public PolarPlotBuilder(PhotometricData photometry, PolarPlotSettings plotSettings, PolarPlotImageSettings imageSettings)
    {
        _Photometry = photometry;
        _PlotSettings = plotSettings;
        _ImageSettings = imageSettings;
    }

    public PhotometricData Photometry => _Photometry;
    private PhotometricData _Photometry;
    public PolarPlotSettings PlotSettings => _PlotSettings;
    private PolarPlotSettings _PlotSettings;
    public PolarPlotImageSettings ImageSettings => _ImageSettings;
    private PolarPlotImageSettings _ImageSettings;

    /// <summary>
    /// Candidate label angles already taken by an earlier curve; because curves share this set, no
    /// two of them place a label at the same candidate angle.
    /// </summary>
    private HashSet<double> ExistingLabelPositionAngles = new HashSet<double>();
    /// <summary>
    /// Candidate screen angles in degrees for curve labels: the multiples of 22.5 except 0, 90, 180
    /// and 270, which are the angles of the axis spokes.
    /// </summary>
    private HashSet<double> PossibleLabelPositionAngles = new HashSet<double>(new[] { 22.5d, 45d, 67.5d, 112.5d, 135d, 157.5d, 202.5d, 225d, 247.5d, 292.5d, 315d, 337.5d });

    public Bitmap CreateImage()
    {
        // The image is square with ImageSize pixels per side and premultiplied alpha; the Graphics
        // is disposed on return, but the bitmap passes to the caller, who must dispose it.
        var image = new Bitmap(ImageSettings.ImageSize, ImageSettings.ImageSize, System.Drawing.Imaging.PixelFormat.Format32bppPArgb);
        using var graphics = Graphics.FromImage(image);

        graphics.CompositingMode = CompositingMode.SourceOver;
        graphics.CompositingQuality = CompositingQuality.HighQuality;
        graphics.TextRenderingHint = TextRenderingHint.AntiAlias;
        graphics.SmoothingMode = SmoothingMode.AntiAlias;
        graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
        graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;

        DrawPolarPlot(graphics);

        return image;
    }

    private void DrawPolarPlot(Graphics g)
    {
        DrawPolarBackground(g);

        // Colors pair with angles by index, so HorizontalAngleColors needs at least as many
        // entries as HorizontalAngles; vertical curves are drawn afterwards and paint over the
        // horizontal ones.
        for (int i = 0; i <= PlotSettings.HorizontalAngles.Count() - 1; i++)
        {
            DrawPolarCurve(g, new Pen(PlotSettings.HorizontalAngleColors[i].ToColor()), PlotSettings.HorizontalAngles[i], PolarPlotCurveMode.HorizontalAngle);
        }

        for (int i = 0; i <= PlotSettings.VerticalAngles.Count() - 1; i++)
        {
            DrawPolarCurve(g, new Pen(PlotSettings.VerticalAngleColors[i].ToColor()), PlotSettings.VerticalAngles[i], PolarPlotCurveMode.VerticalAngle);
        }
    }

    private void DrawPolarBackground(Graphics g)
    {
        g.Clear(Color.White);

        // The plot circle has diameter PlotSize and is inset by Margin at the top and left; for
        // example, PlotSize 400 and Margin 20 give radius 200 and center (220, 220).
        double radius = ImageSettings.PlotSize / 2d;
        var center = new Vector3(radius + ImageSettings.Margin, radius + ImageSettings.Margin, 0d);
        var backgroundPen = new Pen(Color.FromArgb(224, 224, 224));

        var backgroundRingsLabels = new List<string>();
        var backgroundRingsLabelPositions = new List<Vector3>();
        // Rings are evenly spaced out to the plot radius, each labeled with its share of
        // PlotExtents; with 4 rings, radius 200 and PlotExtents 1000, the radii are 50, 100, 150
        // and 200 and the label values are 250, 500, 750 and 1000.
        for (int ringCount = 1, loopTo = ImageSettings.BackgroundRingsCount; ringCount <= loopTo; ringCount++)
        {
            double ringRadius = radius * (ringCount / (double)ImageSettings.BackgroundRingsCount);
            var ringSize = new Vector3(ringRadius, ringRadius, 0d) * 2d;
            var ringTopLeft = center - (ringSize / 2d);
            var drawingRingRectangle = new RectangleF(ringTopLeft.ToDrawingPointF(), ringSize.ToDrawingSizeF());

            g.DrawEllipse(backgroundPen, drawingRingRectangle);

            backgroundRingsLabels.Add((PlotSettings.PlotExtents * (ringCount / (double)ImageSettings.BackgroundRingsCount)).ToNumericString());
            // Each label anchor sits at the top of its ring, because screen y grows downward and
            // UnitY is subtracted.
            backgroundRingsLabelPositions.Add(center - (Vector3.UnitY * ringRadius));
        }

        var backgroundLines = new List<LineSegment3>();
        // Spokes run from 0 to 360 degrees inclusive, so an increment of 30 gives 13 spokes, the
        // last lying on the first. A negative increment fails the test at once and draws no
        // spokes, and the increment must be non-zero for the loop to end.
        for (double angle = 0d; ImageSettings.BackgroundAngleIncrement >= 0d ? angle <= 360d : angle >= 360d; angle += ImageSettings.BackgroundAngleIncrement)
        {
            // Only spokes at multiples of 90 degrees reach the center; all others start at the
            // radius of the first ring.
            double innerRadius = angle % 90d == 0d ? 0d : radius / ImageSettings.BackgroundRingsCount;
            double outerRadius = radius;
            var lineDirection = new Vector3(Math.Cos(angle.ToRadians()), Math.Sin(angle.ToRadians()), 0d);
            backgroundLines.Add(new LineSegment3(center + (lineDirection * innerRadius), center + (lineDirection * outerRadius)));
        }

        DrawLines(g, backgroundPen, backgroundLines);

        if (ImageSettings.ShowBackgroundLabels)
        {
            DrawLabels(g, new SolidBrush(Color.FromArgb(160, 160, 160)), backgroundRingsLabels, backgroundRingsLabelPositions);
        }
    }

    private void DrawPolarCurve(Graphics g, Pen pen, double inputAngle, PolarPlotCurveMode mode)
    {
        var type = Photometry.PhotometricType;

        double radius = ImageSettings.PlotSize / 2d;
        var center = new Vector3(radius + ImageSettings.Margin, radius + ImageSettings.Margin, 0d);

        // The sweep range depends on type and mode. Type A sweeps -180 to 180 for horizontal-mode
        // curves and 0 to 360 for vertical-mode curves; Types B and C sweep -180 to 180 and -90 to
        // 90.
        double minAngle = GetMinCurveAngle(mode, type);
        double ha = GetMaxCurveAngle(mode, type);
        double stepAngle = 1d;

        // This counts the whole-degree samples including both ends; for example, -90 to 90 gives
        // 180 / 1 + 1 = 181.
        int l = (int)Math.Round((ha - minAngle) / stepAngle + 1d);
        var angles = Enumerable.Range(0, l).Select((int q, int i) => i * stepAngle + (double)minAngle).ToList();
        var specifiedAngles = GetSpecifiedAngles(mode);
        // Merging in the measured angles of the swept axis makes the curve pass through each
        // measured value. Union drops duplicates, such as a measured 10 that equals a step, and
        // sorting restores sweep order.
        var pointAngles = angles.Union(specifiedAngles).OrderBy(q => q).ToList();

        var points = new List<Vector3>();
        var specifiedPoints = new List<Vector3>();
        var curveLabels = new List<string>();
        var curveLabelPositions = new List<Vector3>();
        bool labelSpecifiedAngleFound = false;
        double? previousAngle = null;

        foreach (double angle in pointAngles)
        {
            var photometricCoordinate = GetPhotometricCoordinate((double)inputAngle, angle, mode, type);
            double intensity = Photometry.Intensity(photometricCoordinate);
            // Intensity is scaled to PlotExtents, so the curve matches the ring labels; a
            // PlotExtents of zero would give NaN or infinity.
            double radialDistance = radius * (intensity / PlotSettings.PlotExtents);
            // The y component is negated because screen y grows downward, so larger angles turn
            // counter-clockwise on screen. For Type C in horizontal mode, angle 0 becomes -90 and
            // lands directly below the center, and angle 90 becomes 0 and lands to the right.
            double modifiedAngle = GetModifiedAngle((double)angle, mode, type);
            var point = center + (radialDistance * new Vector3(Math.Cos(modifiedAngle.ToRadians()), -Math.Sin(modifiedAngle.ToRadians()), 0d));
            points.Add(point);

            // Measured-angle points are collected separately so they can be marked with diamonds
            // once the curve is drawn.
            if (specifiedAngles.Contains(angle))
                specifiedPoints.Add(point);

            // A label goes on the first sample whose step from the previous angle contains the
            // swept angle of a free candidate. The first sample and points at the center are
            // skipped, and once a label is placed, the flag ends the search for this curve.
            if (ImageSettings.ShowCurveLabels && !labelSpecifiedAngleFound && previousAngle is double a && radialDistance > 0d)
            {
                foreach (double positionAngle in PossibleLabelPositionAngles)
                {
                    if (!ExistingLabelPositionAngles.Contains(positionAngle))
                    {
                        // GetLabelAngle undoes the screen shift of GetModifiedAngle, turning a
                        // candidate screen angle into the swept angle drawn there. For Type A in
                        // vertical mode nothing shifts, so candidate 22.5 is crossed on the step
                        // from 22 to 23 and the label goes on the 23-degree point.
                        double labelAngle = GetLabelAngle(positionAngle, mode, type);
                        if (a <= labelAngle)
                        {
                            if (angle >= labelAngle)
                            {
                                string labelText = GetLabelText(inputAngle, mode, type);
                                curveLabels.Add(labelText);
                                curveLabelPositions.Add(point);
                                ExistingLabelPositionAngles.Add(positionAngle);
                                labelSpecifiedAngleFound = true;
                            }
                        }
                    }
                }
            }

            previousAngle = angle;
        }

        var curve = new LineString3(points);

        // Labels are drawn before the curve, so the curve line paints over them; the
        // measured-angle markers are drawn last.
        if (ImageSettings.ShowCurveLabels)
        {
            DrawLabels(g, pen.Brush, curveLabels, curveLabelPositions);
        }

        DrawLines(g, pen, curve);
        DrawPoints(g, pen, specifiedPoints);
    }

    /// <summary>
    /// Gives the lower end of the sweep; an unknown mode or type throws ArgumentException, as the
    /// other mapping helpers do.
    /// </summary>
    private double GetMinCurveAngle(PolarPlotCurveMode mode, PhotometricType type)
    {
        switch (type)
        {
            case PhotometricType.TypeA:
                switch (mode)
                {
                    case PolarPlotCurveMode.HorizontalAngle:
                        return -180d;
                    case PolarPlotCurveMode.VerticalAngle:
                        return 0d;
                    default:
                        throw new ArgumentException("Invalid plot curve mode.");
                }

            case PhotometricType.TypeB:
            case PhotometricType.TypeC:
                switch (mode)
                {
                    case PolarPlotCurveMode.HorizontalAngle:
                        return -180d;
                    case PolarPlotCurveMode.VerticalAngle:
                        return -90d;
                    default:
                        throw new ArgumentException("Invalid plot curve mode.");
                }

            default:
                throw new ArgumentException("Invalid photometric type.");
        }
    }

    private double GetMaxCurveAngle(PolarPlotCurveMode mode, PhotometricType type)
    {
        switch (type)
        {
            case PhotometricType.TypeA:
                switch (mode)
                {
                    case PolarPlotCurveMode.HorizontalAngle:
                        return 180d;
                    case PolarPlotCurveMode.VerticalAngle:
                        return 360d;
                    default:
                        throw new ArgumentException("Invalid polar plot curve mode.");
                }

            case PhotometricType.TypeB:
            case PhotometricType.TypeC:
                switch (mode)
                {
                    case PolarPlotCurveMode.HorizontalAngle:
                        return 180d;
                    case PolarPlotCurveMode.VerticalAngle:
                        return 90d;
                    default:
                        throw new ArgumentException("Invalid polar plot curve mode.");
                }

            default:
                throw new ArgumentException("Invalid photometric type.");
        }
    }

    /// <summary>
    /// Returns the measured angles of the swept axis: horizontal-mode curves mark
    /// VerticalAnglesFullSet and vertical-mode curves mark HorizontalAnglesFullSet.
    /// </summary>
    private HashSet<double> GetSpecifiedAngles(PolarPlotCurveMode mode)
    {
        switch (mode)
        {
            case PolarPlotCurveMode.HorizontalAngle:
                return new(Photometry.VerticalAnglesFullSet);

            case PolarPlotCurveMode.VerticalAngle:
                return new(Photometry.HorizontalAnglesFullSet);

            default:
                throw new ArgumentException("Invalid polar plot curve mode.");
        }
    }

    /// <summary>
    /// Horizontal mode passes the fixed angle as the first Coordinate argument and sweeps the
    /// second; vertical mode swaps the two.
    /// </summary>
    private Coordinate GetPhotometricCoordinate(double inputAngle, double angle, PolarPlotCurveMode mode, PhotometricType type)
    {
        switch (mode)
        {
            case PolarPlotCurveMode.HorizontalAngle:
                return new Coordinate(inputAngle, angle, type);

            case PolarPlotCurveMode.VerticalAngle:
                return new Coordinate(angle, inputAngle, type);

            default:
                throw new ArgumentException("Invalid polar plot curve mode.");
        }
    }

    /// <summary>
    /// Types B and C, and Type A in horizontal mode, turn the sweep by -90 degrees before wrapping
    /// with BoundAngleDegrees; Type A in vertical mode is drawn unshifted, with 0 pointing right.
    /// </summary>
    private double GetModifiedAngle(double angle, PolarPlotCurveMode mode, PhotometricType type)
    {
        switch (type)
        {
            case PhotometricType.TypeA:
                switch (mode)
                {
                    case PolarPlotCurveMode.HorizontalAngle:
                        return (angle - 90d).BoundAngleDegrees(0d, 360d, 360d);
                    case PolarPlotCurveMode.VerticalAngle:
                        return angle;
                    default:
                        throw new ArgumentException("Invalid plot curve mode.");
                }

            case PhotometricType.TypeB:
            case PhotometricType.TypeC:
                switch (mode)
                {
                    case PolarPlotCurveMode.HorizontalAngle:
                        return (angle - 90d).BoundAngleDegrees(-180d, 180d, 360d);
                    case PolarPlotCurveMode.VerticalAngle:
                        return (angle - 90d).BoundAngleDegrees(-180d, 180d, 360d);
                    default:
                        throw new ArgumentException("Invalid plot curve mode.");
                }

            default:
                throw new ArgumentException("Invalid photometric type.");
        }
    }

    /// <summary>
    /// Inverse of GetModifiedAngle: adds the 90 degrees back and wraps into the same range.
    /// </summary>
    private double GetLabelAngle(double angle, PolarPlotCurveMode mode, PhotometricType type)
    {
        switch (type)
        {
            case PhotometricType.TypeA:
                switch (mode)
                {
                    case PolarPlotCurveMode.HorizontalAngle:
                        return (angle + 90d).BoundAngleDegrees(0d, 360d, 360d);
                    case PolarPlotCurveMode.VerticalAngle:
                        return angle;
                    default:
                        throw new ArgumentException("Invalid plot curve mode.");
                }

            case PhotometricType.TypeB:
            case PhotometricType.TypeC:
                switch (mode)
                {
                    case PolarPlotCurveMode.HorizontalAngle:
                        return (angle + 90d).BoundAngleDegrees(-180d, 180d, 360d);
                    case PolarPlotCurveMode.VerticalAngle:
                        return (angle + 90d).BoundAngleDegrees(-180d, 180d, 360d);
                    default:
                        throw new ArgumentException("Invalid plot curve mode.");
                }

            default:
                throw new ArgumentException("Invalid photometric type.");
        }
    }

    /// <summary>
    /// The label names the curve's fixed angle. Type A horizontal curves show both halves of the
    /// plane, so 30 gives 30-210; Types B and C append H or V, giving 30H or 30V.
    /// </summary>
    private string GetLabelText(double angle, PolarPlotCurveMode mode, PhotometricType type)
    {
        switch (type)
        {
            case PhotometricType.TypeA:
                switch (mode)
                {
                    case PolarPlotCurveMode.HorizontalAngle:
                        return $"{angle}-{(angle + 180d).BoundAngleDegrees(0d, 360d, 360d)}";
                    case PolarPlotCurveMode.VerticalAngle:
                        return $"{angle}";
                    default:
                        throw new ArgumentException("Invalid plot curve mode.");
                }

            case PhotometricType.TypeB:
            case PhotometricType.TypeC:
                switch (mode)
                {
                    case PolarPlotCurveMode.HorizontalAngle:
                        return $"{angle}H";
                    case PolarPlotCurveMode.VerticalAngle:
                        return $"{angle}V";
                    default:
                        throw new ArgumentException("Invalid plot curve mode.");
                }

            default:
                throw new ArgumentException("Invalid photometric type.");
        }
    }

    private void DrawLines(Graphics g, Pen pen, IEnumerable<LineSegment3> lines)
    {
        foreach (var line in lines)
        {
            g.DrawLine(pen, line.P1.ToDrawingPointF(), line.P2.ToDrawingPointF());
        }
    }

    /// <summary>
    /// A closed string repeats its first node at the end so the outline meets itself; First
    /// enumerates the lazy sequence again before ToArray materializes it.
    /// </summary>
    private void DrawLines(Graphics g, Pen pen, LineString3 lines)
    {
        var points = lines.Nodes.Select(q => q.ToDrawingPointF());

        if (lines.Closed)
        {
            points = points.Concat(new[] { points.First() });
        }

        g.DrawLines(pen, points.ToArray());
    }

    /// <summary>
    /// Each marker is a 0.01-unit segment, and its diamond caps form the visible diamond. The caps
    /// are set on the caller's pen, so anything drawn with that pen afterwards also gets them; the
    /// curve is drawn before this call.
    /// </summary>
    private void DrawPoints(Graphics g, Pen pen, IEnumerable<Vector3> points)
    {
        const double size = 0.01d;

        pen.StartCap = LineCap.DiamondAnchor;
        pen.EndCap = LineCap.DiamondAnchor;

        foreach (var point in points)
        {
            g.DrawLine(pen, point.ToDrawingPointF(), point.WithX(point.X + size).ToDrawingPointF());
        }
    }

    /// <summary>
    /// Labels and positions pair by index, so the position list needs at least as many entries as
    /// the label list. Each position is the top-left corner of its text, and one font is created
    /// and disposed per call.
    /// </summary>
    private void DrawLabels(Graphics g, Brush brush, List<string> labels, List<Vector3> labelPositions)
    {
        using (var font = ImageSettings.LabelFont.CreateDrawingFont())
        {
            for (int i = 0, loopTo = labels.Count - 1; i <= loopTo; i++)
            {
                g.DrawString(labels[i], font, brush, labelPositions[i].ToDrawingPointF());
            }
        }
    }
}
