/*
 * Exercises the geometry layer end to end: regions with openings, triangulation, transforms,
 * line–surface hits, closed solids, view projection, bounding boxes, line mending, isolines,
 * calc-point spacing, roadway point grids, a signed distance field and colour interpolation. Most
 * tests build shapes from CreateRectangle and the SquareWithHole helper, then check areas, points
 * and normals with AssertClose or xUnit's precision overloads. Two tests depend on process-wide
 * state: the signed distance field test attaches a WinForms Idle handler and removes it in a
 * finally block.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Xunit;

namespace Valrefen.Core.Tests;

public class GeometryTests
{
    /// <summary>
    /// Absolute distance allowed between two vectors in AssertClose unless a test passes a looser
    /// one.
    /// </summary>
    private const double Tolerance = 1e-9;

    /// <summary>
    /// Compares by the length of the difference vector, so one check covers all three coordinates
    /// at once.
    /// </summary>
    private static void AssertClose(Vector3 expected, Vector3 actual, double tolerance = Tolerance)
    {
        Assert.True((expected - actual).Magnitude() < tolerance, $"expected {expected}, got {actual}");
    }

    /// <summary>
    /// Component-wise mean, used as a triangle's centroid or a face's centre; the sequence is
    /// enumerated twice, once to sum and once to count.
    /// </summary>
    private static Vector3 Average(IEnumerable<Vector3> points) => points.Aggregate(Vector3.Origin, (sum, p) => sum + p) / points.Count();

    // The 4 x 4 square around the origin with a 2 x 2 square opening in its middle, 12 square
    // units of area.
    private static Region3 SquareWithHole() => new Region3(new Surface3(
        Polygon3.CreateRectangle(4, 4, Vector3.Origin),
        new[] { Polygon3.CreateRectangle(2, 2, Vector3.Origin).Reverse() }));

    /// <summary>
    /// Three sample points cover the three cases: in the ring, in the opening and outside.
    /// </summary>
    [Fact]
    public void RegionWithOpeningHasAreaAndContainment()
    {
        var region = SquareWithHole();

        // 16 for the outer square minus 4 for the opening gives 12.
        Assert.Equal(12, region.Area, 9);
        Assert.True(region.Contains2D(new Vector3(1.5, 0, 0), onEdgeIsInside: true, evaluateOpenings: true));
        // The origin sits in the opening, so it is outside once openings are evaluated.
        Assert.False(region.Contains2D(new Vector3(0, 0, 0), onEdgeIsInside: true, evaluateOpenings: true));
        // With openings ignored, the same origin falls inside the outer 4 x 4 boundary.
        Assert.True(region.Contains2D(new Vector3(0, 0, 0), onEdgeIsInside: true, evaluateOpenings: false));
        // The outer square spans -2 to 2, so x = 3 is outside.
        Assert.False(region.Contains2D(new Vector3(3, 0, 0), onEdgeIsInside: true, evaluateOpenings: true));
    }

    [Fact]
    public void TriangulatingSurfaceWithOpeningCoversOnlyTheSurface()
    {
        // The surface is lifted and tilted so the triangulation has to go through its 2D frame.
        var transform = Transform3.CreateTranslationOrientation(new Vector3(5, -3, 2), 30, 40, 0);
        // Position and orientation change but not size, so the triangles must still total 12.
        var surface = SquareWithHole().Surfaces[0].Transform(transform);

        var triangles = surface.Triangulate().SelectMany(mesh => mesh.Polygons).ToList();

        Assert.NotEmpty(triangles);
        Assert.Equal(12, triangles.Sum(t => t.Area), 6);
        var inverse = transform.Inverse;
        Assert.All(triangles, t =>
        {
            // Mapping each centroid back through the inverse returns it to the untilted frame,
            // where the opening is the 2 x 2 square |x| < 1, |y| < 1.
            var local = Average(t.Nodes).Transform(inverse);
            Assert.False(Math.Abs(local.X) < 1 && Math.Abs(local.Y) < 1, $"triangle in the opening at {local}");
        });
    }

    [Fact]
    public void TransformRoundTripsThroughItsInverseAndRotatesAboutAPoint()
    {
        // Scaling by 2 is included so the inverse must undo scale as well as rotation and
        // translation.
        var transform = Transform3.CreateTranslationOrientation(new Vector3(1, 2, 3), 30, 20, 10, 5).Scale(2);
        var point = new Vector3(-4, 0.5, 7);

        AssertClose(point, point.Transform(transform).Transform(transform.Inverse));
        Assert.False(transform.IsIdentity);

        // A quarter turn about the vertical axis through (1, 0, 0) keeps that point and turns
        // (2, 0, 0) to (1, 1, 0).
        var rotation = Transform3.CreateRotation(new Vector3(1, 0, 0), Vector3.UnitZ, Math.PI / 2);
        AssertClose(new Vector3(1, 0, 0), new Vector3(1, 0, 0).Transform(rotation));
        // Relative to the pivot, (2, 0, 0) is (1, 0, 0); a quarter turn about Z makes that (0, 1,
        // 0), and adding the pivot back gives (1, 1, 0).
        AssertClose(new Vector3(1, 1, 0), new Vector3(2, 0, 0).Transform(rotation));

        // Steps act in the order they are chained: translate, then rotate about the origin.
        var chained = Transform3.CreateTranslation(Vector3.UnitX).Rotate(Transform3.RotationAxis.Z, Math.PI / 2);
        // The origin is first moved to (1, 0, 0), then turned a quarter about Z to (0, 1, 0).
        AssertClose(new Vector3(0, 1, 0), Vector3.Origin.Transform(chained));
        // With translations off, UnitX is treated as a direction and only turns, so it lands on
        // (0, 1, 0) too.
        AssertClose(new Vector3(0, 1, 0), Vector3.UnitX.Transform(chained, applyScalings: true, applyTranslations: false));
    }

    [Fact]
    public void RotateAlignTurnsVectorOntoTargetIncludingTheOppositeDirection()
    {
        // Length 3, since 1 + 4 + 4 = 9.
        var direction = new Vector3(1, 2, 2);

        // The aligned vector keeps its length, so it becomes 3 times UnitZ rather than UnitZ.
        AssertClose(Vector3.UnitZ * 3, direction.Transform(Transform3.Identity.RotateAlign(direction, Vector3.UnitZ)));
        // Exactly opposite vectors have a zero cross product and give no rotation axis, so this
        // checks that case separately.
        AssertClose(-Vector3.UnitZ, Vector3.UnitZ.Transform(Transform3.Identity.RotateAlign(Vector3.UnitZ, -Vector3.UnitZ)));
    }

    [Fact]
    public void PolygonOnATiltedPlaneMapsOntoXY()
    {
        // A 4 x 2 rectangle placed at (3, 4, 5) on a plane tilted off every axis.
        var polygon = Polygon3.CreateRectangle(4, 2, new Vector3(3, 4, 5), new Vector3(1, 1, 1));

        var flat = polygon.Polygon2D;

        // Every node of the flattened copy lies at z = 0, area is unchanged and the normal becomes
        // +Z.
        Assert.All(flat.Nodes, n => Assert.Equal(0, n.Z, 9));
        Assert.Equal(polygon.Area, flat.Area, 9);
        AssertClose(Vector3.UnitZ, flat.UnitNormal);
    }

    [Fact]
    public void LineSurfaceIntersectorHitsSurfacesButNotTheirOpenings()
    {
        // The square with its opening is raised to z = 3 and is the only surface the intersector
        // can hit.
        var floor = SquareWithHole().Transform(Transform3.CreateTranslation(new Vector3(0, 0, 3)));
        var intersector = new LineSurfaceIntersector(new List<ISurfaceGeometry> { floor });

        // Starting at z = 10 and pointing down, this ray meets the ring at x = 1.5.
        var hits = intersector.SurfacesIntersectingLine(new LineSegment3(new Vector3(1.5, 0, 10), new Vector3(1.5, 0, 9)), LineSegment3.LineMode.Ray).ToList();
        // Over the origin the ray passes through the opening.
        var throughOpening = intersector.SurfacesIntersectingLine(new LineSegment3(new Vector3(0, 0, 10), new Vector3(0, 0, 9)), LineSegment3.LineMode.Ray);
        // Pointing up, away from the floor.
        var upward = intersector.SurfacesIntersectingLine(new LineSegment3(new Vector3(1.5, 0, 10), new Vector3(1.5, 0, 11)), LineSegment3.LineMode.Ray);
        // In segment mode the line stops at z = 9, well short of z = 3.
        var tooShort = intersector.SurfacesIntersectingLine(new LineSegment3(new Vector3(1.5, 0, 10), new Vector3(1.5, 0, 9)), LineSegment3.LineMode.Segment);

        var hit = Assert.Single(hits);
        AssertClose(new Vector3(1.5, 0, 3), hit.IntersectionPoint);
        // The distance is from the start point: 10 - 3 = 7.
        Assert.Equal(7, hit.IntersectionDistance, 9);
        Assert.Empty(throughOpening);
        Assert.Empty(upward);
        Assert.Empty(tooShort);
    }

    [Fact]
    public void ExtrudedRegionAndCuboidsAreClosedWithOutwardFaces()
    {
        // A 4 x 2 rectangle centred on the origin, extruded 1 up, makes a 4 x 2 x 1 box.
        var extruded = new Region3(new Surface3(Polygon3.CreateRectangle(4, 2, Vector3.Origin))).Extrude(new Vector3(0, 0, 1));
        var box = new OrientedBoundingBox(new Vector3(4, 2, 1), Transform3.CreateTranslationOrientation(new Vector3(1, 1, 1), 45, 10, 0)).Geometry;
        // A camera at (10, 0, 2) looking at the origin with +Z up.
        var frustum = new Viewpoint(new Camera(new Vector3(10, 0, 2), Vector3.Origin, Vector3.UnitZ), 1.5).ViewFrustum();

        // Two 4 x 2 caps, two 4 x 1 sides and two 2 x 1 ends: 16 + 8 + 4 = 28.
        Assert.Equal(28, extruded.Surfaces.Sum(s => s.Area), 9);
        // The corner is (2, 1, 1) because the rectangle runs from -2 to 2 and -1 to 1, and the
        // extrusion adds 1 in z.
        AssertClose(new Vector3(2, 1, 1), extruded.BoundingBox.Maximum);
        foreach (var mesh in new[] { extruded, box, frustum })
        {
            var surfaces = mesh.Surfaces.ToList();
            Assert.Equal(6, surfaces.Count);
            // The mean of the corners lies inside a convex solid, so every face's own mean lies on
            // the side its outward normal points to.
            var center = Average(surfaces.SelectMany(s => s.Nodes()));
            Assert.All(surfaces, s => Assert.True(Vector3.DotProduct(s.Boundary.UnitNormal, Average(s.Boundary.Nodes) - center) > 0, $"inward face {s.Boundary.UnitNormal}"));
        }
    }

    [Fact]
    public void ViewProjectionPutsTheFocalPointInTheViewportCenter()
    {
        // A 200 x 100 viewport, so its centre is at (100, 50).
        var viewport = new Viewport(0, 0, 200, 100);
        foreach (var projection in new[] { ViewProjection.Perspective, ViewProjection.Orthographic })
        {
            // Looking from (10, 0, 5) down toward (0, 0, 1) with +Z up.
            var viewpoint = new Viewpoint(new Camera(new Vector3(10, 0, 5), new Vector3(0, 0, 1), Vector3.UnitZ), projection, 2);
            var matrix = Transform3.CalculateViewProjectionMatrix(viewport, viewpoint, Vector2.Origin);

            var center = viewport.CalculateViewportPosition(new Vector3(0, 0, 1), matrix);
            var above = viewport.CalculateViewportPosition(new Vector3(0, 0, 2), matrix);
            var right = viewport.CalculateViewportPosition(new Vector3(0, 1, 1), matrix);

            Assert.Equal(100, center.X, 6);
            Assert.Equal(50, center.Y, 6);
            // Viewport Y grows downward, so a point higher in the world gets a smaller Y.
            Assert.True(above.Y < center.Y, $"{projection}: up is drawn toward the top");
            // Looking toward -X with +Z up, screen right is along +Y.
            Assert.True(right.X > center.X, $"{projection}: +Y seen from +X is on the right");
        }
    }

    [Fact]
    public void SimpleGeometryBoundingBoxIgnoresEmptyParts()
    {
        // A region away from the origin beside a missing region, with no lines and no points.
        var region = new Region3(new Surface3(Polygon3.CreateRectangle(new Vector3(8, 8, 5), 4, 4)));
        // The null entry must be skipped rather than pull the box toward the origin.
        var geometry = new SimpleGeometry(new[] { region, null });

        // This CreateRectangle overload takes a corner, so the box runs from (8, 8, 5) to (12, 12,
        // 5).
        AssertClose(new Vector3(8, 8, 5), geometry.BoundingBox.Minimum);
        AssertClose(new Vector3(12, 12, 5), geometry.BoundingBox.Maximum);
    }

    [Fact]
    public void MendingLinesKeepsALoopThatTouchesAnOpenLine()
    {
        var open = new LineString3(new Vector3(-2, 0, 0), new Vector3(0, 0, 0));
        var loop = new LineString3(new[] { new Vector3(0, 0, 0), new Vector3(1, 0, 0), new Vector3(1, 1, 0) }, true);

        // The open line ends at the loop's first node; the loop should come back as it was, not be
        // joined to the open line.
        var mended = LineString3.MendLineStrings(new[] { open, loop }).ToList();

        Assert.Equal(2, mended.Count);
        Assert.Contains(loop, mended);
    }

    [Fact]
    public void PolygonDropsNodesRepeatedAtSinglePrecision()
    {
        // The middle node differs from (1, 0, 0) by 1e-9, which is lost when rounded to single
        // precision, so it counts as a repeat.
        var polygon = new Polygon3(new Vector3(0, 0, 0), new Vector3(1, 0, 0), new Vector3(1 + 1e-9, 1e-9, 0), new Vector3(1, 1, 0), new Vector3(0, 1, 0));

        Assert.Equal(4, polygon.Nodes.Length);
        // What remains is the unit square.
        Assert.Equal(1, polygon.Area, 6);
    }

    [Fact]
    public void IsolineRunsFromANodeOnTheLevelToTheOppositeEdge()
    {
        // Node values 1, 2 and 0; level 1 touches the first node exactly.
        var triangle = new Polygon3(new Vector3(0, 0, 0), new Vector3(2, 0, 0), new Vector3(0, 2, 0)).WithValues(new double[] { 1, 2, 0 });

        var line = ContourUtilities.CreateIsoline(triangle, 1);

        Assert.NotNull(line);
        AssertClose(new Vector3(0, 0, 0), line.Nodes[0]);
        // The opposite edge runs from value 2 at (2, 0, 0) to value 0 at (0, 2, 0), so level 1
        // lies halfway along it, at (1, 1, 0).
        AssertClose(new Vector3(1, 1, 0), line.Nodes[1]);
    }

    [Fact]
    public void RecommendedSpacingFollowsTheGeometryOfACopy()
    {
        var definition = new SimpleDefinition("Floor", "1", null, Metric.Illuminance, new SimpleGeometry(new Region3(new Surface3(Polygon3.CreateRectangle(10, 10, Vector3.Origin)))), null);
        // Expected spacing for a 10 x 10 floor.
        Assert.Equal(1.43, definition.MaximumRecommendedCalcPointSpacing, 2);

        var copy = definition.WithGeometry(new SimpleGeometry(new Region3(new Surface3(Polygon3.CreateRectangle(100, 100, Vector3.Origin)))));

        // For the 100 x 100 copy the spacing is recomputed from the new geometry: 7.15, five times
        // the earlier 1.43.
        Assert.Equal(7.15, copy.MaximumRecommendedCalcPointSpacing, 2);
    }

    [Fact]
    public void RoadwayLaneShorterThanItsMinimumCountStillGetsTheMinimumPointsAlong()
    {
        // A 20 m lane with points at most 3 m apart, half a spacing from each end, at least ten
        // along; 3 m apart only seven fit. Across the 3.5 m lane three rows fit 1 m apart.
        var along = new AlongRoadwayCalcPointsOptions(AlongRoadwayPointsSpacingMode.PerLuminaireCycle, null, new RoadwayDynamicSpacingOptions(10, 3, 0.5, 0.5));
        var across = new AcrossRoadwayCalcPointsOptions(AcrossRoadwayPointsSpacingMode.PerLane, AcrossRoadwayPointsSpacingPerLaneMode.Dynamic, null, null, new RoadwayDynamicSpacingOptions(3, 1, 0.5, 0.5));
        var options = new RoadwayOptions(new RoadwayCalcPointsOptions(across, along), new RoadwayObserverOptions(ObserverRoadwayLocationType.None, 1.5, null, null));
        var standard = new RoadwayStandard("Lane", null, new Dictionary<Metric, RoadwayOptions> { [Metric.Illuminance] = options }, null);
        var roadway = new RoadwaySection(BaselineType.Right, new LineSegment3(Vector3.Origin, new Vector3(20, 0, 0)), false, new[] { new LaneSection(LaneType.PrimaryDirection, 3.5) });

        var series = Assert.Single(new RoadwayDefinition(roadway, standard).CreateCalcPoints());

        // Three rows across, each with at least the minimum of ten points along, gives at least
        // 30.
        Assert.True(series.CalcPointsCount >= 3 * 10, $"{series.CalcPointsCount} points");
    }

    [Fact]
    public void SignedDistanceField2DPointsToTheNearestEdge()
    {
        // One row: outside, outside, inside, inside, outside. The second inside pixel's nearest
        // outside pixel lies one to its right, and so does the second outside pixel's nearest
        // inside pixel; red carries the x offset, -3 to 3 onto 0 to 1.
        var image = new SixLabors.ImageSharp.Image<SixLabors.ImageSharp.PixelFormats.Rgba32>(5, 1);
        // Pixels 2 and 3 are filled opaque white and the rest stay at the default, marking inside
        // and outside.
        image[2, 0] = image[3, 0] = new SixLabors.ImageSharp.PixelFormats.Rgba32(255, 255, 255, 255);
        SixLabors.ImageSharp.Image<SixLabors.ImageSharp.PixelFormats.Rgba32> field;

        // The creator shows its timing report in a message box, closed as it opens.
        EventHandler close = (sender, e) => System.Windows.Forms.Application.OpenForms.Cast<System.Windows.Forms.Form>().ToList().ForEach(form => form.Close());
        // The handler runs whenever the message loop goes idle and closes every open form, so the
        // message box cannot block the test.
        System.Windows.Forms.Application.Idle += close;
        try { field = new SignedDistanceFieldCreator(3).Create2D(image); }
        finally { System.Windows.Forms.Application.Idle -= close; }

        // An x offset of +1 maps to (1 + 3) / 6 = 2/3 in red; a y offset of 0 maps to 0.5 in
        // green.
        var oneToTheRight = new SixLabors.ImageSharp.PixelFormats.Rgba32(2 / 3f, 0.5f, 0, 1);
        Assert.Equal(oneToTheRight, field[3, 0]);
        Assert.Equal(oneToTheRight, field[1, 0]);
    }

    [Fact]
    public void InterpolationGivesTheFractionAtTheEnds()
    {
        // The value equals the lower end, so the fraction is 0; at the upper end it is 1.
        Assert.Equal(0, ValrefenMath.InterpolateLinear(5, 5, 10));
        Assert.Equal(1, ValrefenMath.InterpolateLinear(10, 5, 10));
    }

    [Fact]
    public void ColorMapInterpolatesInRgbAndTheLongWayRoundTheHue()
    {
        var values = new[] { 0d, 100d };
        var rgb = new ValueColorMap(values, new[] { new Color4(0, 0, 0, 1), new Color4(1, 1, 1, 1) });
        var hue = new ValueColorMap(values, new[] { new Color4(1, 0, 0, 1), new Color4(0, 0, 1, 1) }, Color4.InterpolationMode.HslLong, false);

        // A quarter of the way from 0 to 100 in RGB gives 0.25 in every channel.
        var grey = rgb.Color(25);
        var middle = hue.Color(50);

        Assert.Equal(0.25, grey.R, 9);
        Assert.Equal(0.25, grey.B, 9);
        // Red (0 degrees) to blue (240 degrees) the long way passes green (120 degrees).
        Assert.Equal(0, middle.R, 9);
        Assert.Equal(1, middle.G, 9);
        Assert.Equal(0, middle.B, 9);
    }
}
