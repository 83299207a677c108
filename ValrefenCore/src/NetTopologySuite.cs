/*
 * Converts the project's Polygon3, Surface3, Region3, LineString3 and Vector3 shapes to
 * NetTopologySuite geometries, runs a NetTopologySuite operation on them, and converts the result
 * back. The operations are relate, distance, buffer, offset, nearest points, line merging,
 * densifying, union, boolean overlay and repair of self-intersecting regions. Results return
 * through CreateValrefenRegionFromNtsGeometry or CreateValrefenSurfaceFromNtsPolygon. These return
 * null for empty or collapsed output, so many callers can receive null. Polygon rings are
 * converted in reversed node order and converted back in reversed order, which restores the
 * original order. Polygon and point conversions drop Z, while line-string conversions keep it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using IGeometryCollection = NetTopologySuite.Geometries.GeometryCollection;
using IGeometry = NetTopologySuite.Geometries.Geometry;
using IPolygon = NetTopologySuite.Geometries.Polygon;
using ILineString = NetTopologySuite.Geometries.LineString;
using ILinearRing = NetTopologySuite.Geometries.LinearRing;
using IMultiPolygon = NetTopologySuite.Geometries.MultiPolygon;
using IMultiLineString = NetTopologySuite.Geometries.MultiLineString;
using IPoint = NetTopologySuite.Geometries.Point;
using IBufferParameters = NetTopologySuite.Operation.Buffer.BufferParameters;
using Valrefen.Core.NetTopologySuiteUtilities;
using NetTopologySuite.Algorithm;
using NetTopologySuite.Densify;
using NetTopologySuite.Geometries;
using NetTopologySuite.Geometries.Utilities;
using NetTopologySuite.Noding.Snapround;
using NetTopologySuite.Operation.Buffer;
using NetTopologySuite.Operation.Distance;
using NetTopologySuite.Operation.Linemerge;
using NetTopologySuite.Operation.Overlay;
using NetTopologySuite.Operation.Overlay.Snap;
using NetTopologySuite.Operation.Union;
using Polygonizer = NetTopologySuite.Operation.Polygonize.Polygonizer;

namespace Valrefen.Core;

internal static class NetTopologySuite
{
    /// <summary>
    /// Every geometry built here comes from this factory, which uses NetTopologySuite's default
    /// floating precision model, so coordinates are not rounded to a grid.
    /// </summary>
    private static readonly GeometryFactory DefaultFactory = new(new PrecisionModel());
    private static readonly ValueComparerDoublePrecision ValueComparer = new();

    internal static Polygon3 MinimumRectangle(Polygon3 polygon)
    {
        // The diameter is computed on the boundary ring only; openings do not affect the
        // rectangle.
        var md = new MinimumDiameter(CreateNtsLinearRingFromValrefenPolygon(polygon));
        // A zero diameter means every node lies on one point, so no rectangle can be formed and
        // null is returned.
        if (md.Length > 0)
        {
            return CreateValrefenSurfaceFromNtsPolygon(md.GetMinimumRectangle() as IPolygon).Boundary;
        }
        return null;
    }

    internal static double RectangularAspectRatio(Polygon3 polygon)
    {
        // MinimumRectangle can return null for a degenerate polygon, which is taken as an
        // unbounded ratio. A zero-length edge makes the ratio divide by zero.
        var mr = MinimumRectangle(polygon);
        if (mr == null)
            return double.PositiveInfinity;
        // Two consecutive edges of the rectangle give its width and height.
        var l0 = mr.Edge(0);
        var l1 = mr.Edge(1);
        // The longer side is divided by the shorter one, so the ratio is at least 1; for sides 4
        // and 2 the result is 4 / 2 = 2.
        if (l0.Length > l1.Length)
            return l0.Length / l1.Length;
        else
            return l1.Length / l0.Length;
    }

    internal static GeometrySpatialRelationship<Region3, Vector3> RegionRelate(Region3 a, Vector3 b)
    {
        // The point is built without Z, so the relation is decided in the XY plane only.
        return a.MultiPolygon().Relate(CreateNtsPointFromValrefenVector(b)).ToGeometrySpatialRelationship((a), (b));
    }

    internal static GeometrySpatialRelationship<Region3, Region3> RegionRelate(Region3 a, Region3 b)
    {
        return a.MultiPolygon().Relate(b.MultiPolygon()).ToGeometrySpatialRelationship((a), (b));
    }

    internal static bool RegionsIntersect(Region3 a, Region3 b)
    {
        return a.MultiPolygon().Intersects(b.MultiPolygon());
    }

    internal static bool RegionContains(Region3 a, Region3 b)
    {
        return a.MultiPolygon().Contains(b.MultiPolygon());
    }

    internal static bool RegionContains(Region3 a, Vector3 b)
    {
        return a.MultiPolygon().Contains(CreateNtsPointFromValrefenVector(b));
    }

    internal static double RegionRegionDistance(Region3 a, Region3 b)
    {
        // NetTopologySuite distance between areal geometries is zero when they touch or overlap,
        // and positive only when they are apart.
        return a.MultiPolygon().Distance(b.MultiPolygon());
    }

    internal static double RegionAreaPointDistance(Region3 a, Vector3 b)
    {
        var bp = CreateNtsPointFromValrefenVector(b);
        // Measures to the filled area, so a point inside the region gives zero.
        return a.MultiPolygon().Distance(bp);
    }

    internal static double RegionBoundaryPointDistance(Region3 a, Vector3 b)
    {
        var p = CreateNtsPointFromValrefenVector(b);
        // Measures to the boundary lines instead of the area, so a point inside the region still
        // gets its distance to the nearest edge or opening edge.
        return a.MultiLineString().Distance(p);
    }

    internal static double SurfaceAreaPointDistance(Surface3 a, Vector3 b)
    {
        var p = CreateNtsPointFromValrefenVector(b);
        // A point inside the surface, outside its openings, gives zero.
        return a.Polygon().Distance(p);
    }

    internal static double SurfaceBoundaryPointDistance(Surface3 a, Vector3 b)
    {
        var p = CreateNtsPointFromValrefenVector(b);
        return a.MultiLineString().Distance(p);
    }

    internal static double PolygonAreaPointDistance(Polygon3 a, Vector3 b)
    {
        var p = CreateNtsPointFromValrefenVector(b);
        // Only the polygon's own ring is used, so any point inside it gives zero.
        return a.Polygon().Distance(p);
    }

    internal static double PolygonBoundaryPointDistance(Polygon3 a, Vector3 b)
    {
        var p = CreateNtsPointFromValrefenVector(b);
        // Only the ring's lines are used, so an interior point gets a positive distance.
        return a.LineString().Distance(p);
    }

    private static Region3 BufferRegion(Region3 region, double distance, IBufferParameters parameters)
    {
        // In NetTopologySuite a negative distance shrinks the region; an empty result becomes null
        // after conversion.
        var geom = region.MultiPolygon().Buffer(distance, parameters);
        return CreateValrefenRegionFromNtsGeometry(geom);
    }

    internal static Region3 BufferRegion(Region3 region, double distance)
    {
        // Bevel joins cut convex corners off with a straight edge instead of rounding them.
        var param = new BufferParameters
        {
            JoinStyle = JoinStyle.Bevel
        };
        return BufferRegion(region, distance, param);
    }

    internal static Region3 BufferRegion(Region3 region, double distance, int segmentsPerQuadrant)
    {
        // Round joins approximate each quarter circle with segmentsPerQuadrant segments, so larger
        // values give smoother but denser outlines.
        var param = new BufferParameters
        {
            JoinStyle = JoinStyle.Round,
            QuadrantSegments = segmentsPerQuadrant
        };
        return BufferRegion(region, distance, param);
    }

    internal static Region3 BufferRegion(Region3 region, double distance, double mitreLimit)
    {
        // Mitre joins keep sharp corners until the corner extends further than mitreLimit times
        // the distance, after which it is cut off.
        var param = new BufferParameters
        {
            JoinStyle = JoinStyle.Mitre,
            MitreLimit = mitreLimit
        };
        return BufferRegion(region, distance, param);
    }

    // By default invalid buffer is returned (it has other usage)
    public static LineString3 BufferLineStringHorizontal(LineString3 lineString, double distance, bool returnInvalidBuffer = true)
    {
        // A mitre join keeps one offset vertex per input corner where it can, which is what lets
        // the Z values be paired with the input nodes by index below.
        var param = new BufferParameters
        {
            JoinStyle = JoinStyle.Mitre
        };
        var coordsLine = CreateNtsCoordinatesFromValrefenLineString(lineString);
        // The offset is computed in XY only, using the explicitly closed coordinate list when the
        // line is closed.
        var oc = new OffsetCurveBuilder(new PrecisionModel(), param).GetOffsetCurve(coordsLine, distance);
        if (oc == null)
        {
            // A zero distance leaves the line in place, so the input is returned unchanged.
            if (distance == 0)
                return lineString;
            return null;
        }
        // Each offset point takes the Z of the input vertex at the same index. Zip stops at the
        // shorter sequence, so extra or missing offset vertices drop the tail when
        // returnInvalidBuffer allows the mismatch.
        if (oc.Length == coordsLine.Length || returnInvalidBuffer)
        {
            return new LineString3(oc.Zip(coordsLine, (a, b) => new Vector3(a.X, a.Y, b.Z)));
        }
        return null;
    }

    public static LineSegment3 NearestPoints(LineString3 line, Vector3 point)
    {
        var ntsLine = CreateNtsLineStringFromValrefenLineString(line);
        var ntsPoint = new Point(point.X, point.Y, point.Z);

        var res = DistanceOp.NearestPoints(ntsLine, ntsPoint);
        // res[0] lies on the line and res[1] is the point itself; Z is set to 0 on both ends.
        return new LineSegment3(new Vector3(res[0].X, res[0].Y, 0), new Vector3(res[1].X, res[1].Y, 0));
    }

    public static LineSegment3 NearestPoints(LineString3 lineA, LineString3 lineB)
    {
        var ntsLine = CreateNtsLineStringFromValrefenLineString(lineA);
        var ntsLine2 = CreateNtsLineStringFromValrefenLineString(lineB);

        var res = DistanceOp.NearestPoints(ntsLine, ntsLine2);
        // res[0] lies on lineA and res[1] on lineB; Z is dropped.
        return new LineSegment3(new Vector3(res[0].X, res[0].Y, 0), new Vector3(res[1].X, res[1].Y, 0));
    }


    public static IList<LineString3> MergeLineStrings(IEnumerable<LineString3> lines)
    {
        var ntsLines = lines.Select(CreateNtsLineStringFromValrefenLineString);
        var merger = new LineMerger();
        // LineMerger joins lines that meet end to end into the longest possible chains; Z survives
        // because the input coordinates carry it.
        merger.Add(ntsLines);
        return merger.GetMergedLineStrings()
            .Select(x => CreateValrefenLineStringFromNtsCoordinates(x.Coordinates))
            .ToList();
    }

    internal static Region3 DensifyRegion(Region3 region, double maxEdgeLength)
    {
        // Widening the limit by the comparer's tolerance stops an edge whose length equals
        // maxEdgeLength within rounding error from being split.
        maxEdgeLength += ValueComparer.AbsoluteAllowableError;

        var r = region.MultiPolygon();
        var geom = Densifier.Densify(r, maxEdgeLength);
        return CreateValrefenRegionFromNtsGeometry(geom);
    }

    internal static Region3 SelfMergeRegion(Region3 region)
    {
        var pols = region.MultiPolygon().Geometries;
        // Overlapping or touching surfaces of the region fuse into single polygons.
        var polygon = CascadedPolygonUnion.Union(pols);
        return CreateValrefenRegionFromNtsGeometry(polygon);
    }

    internal static Region3 MergeRegions(Region3 a, Region3 b, GeometryBooleanOperation operation)
    {
        var op = GetNtsBooleanOperation(operation);
        // SnapIfNeededOverlayOp first tries a plain overlay and retries with snapped inputs if
        // that fails with a robustness error.
        var polygon = SnapIfNeededOverlayOp.Overlay(a.MultiPolygon(), b.MultiPolygon(), op);
        return CreateValrefenRegionFromNtsGeometry(polygon);
    }

    private static SpatialFunction GetNtsBooleanOperation(GeometryBooleanOperation operation)
    {
        switch (operation)
        {
            case GeometryBooleanOperation.And:
                return SpatialFunction.Intersection;
            case GeometryBooleanOperation.Or:
                return SpatialFunction.Union;
            case GeometryBooleanOperation.Xor:
                return SpatialFunction.SymDifference;
            case GeometryBooleanOperation.Subtract:
                return SpatialFunction.Difference;
            default:
                // Any enum value outside the four handled cases is rejected.
                throw new ArgumentOutOfRangeException();
        }
    }

    internal static Region3 CleanSelfIntersectingRegion(Region3 region)
    {
        // surface and openings are treated as separate objects
        var boundary = NodeSelfIntersectingRegionWithoutHoles(region.Boundaries);
        // The Polygonizer returns every closed face of the noded lines, so the openings are
        // polygonized on their own and subtracted afterwards rather than mixed into the boundary
        // linework.
        var opening = NodeSelfIntersectingRegionWithoutHoles(region.Openings);
        return CreateValrefenRegionFromNtsGeometry(boundary.Difference(opening));
    }

    private static IMultiPolygon NodeSelfIntersectingRegionWithoutHoles(Region3 region)
    {
        // Unioning the rings splits them at every crossing, which the Polygonizer needs. A
        // figure-eight ring, for example, becomes two lobes meeting at one node.
        var lineString = region.MultiLineString().Union();
        var ntsPolygonizer = new Polygonizer();
        ntsPolygonizer.Add(lineString);
        var polys = ntsPolygonizer.GetPolygons();
        return region.MultiPolygon().Factory.CreateMultiPolygon(GeometryFactory.ToPolygonArray(polys));
    }

    private static Region3 NodeSelfIntersectingRegion_UnsureIfThisWorksInAllCases(Region3 region)
    {
        var pm = new PrecisionModel();

        // The approach is specific to NTS Polygonizer (because unioned geometry further used)
        IList<IGeometry> ts = LinearComponentExtracter.GetLines(region.MultiPolygon()).ToList();
        // The snap-rounding noder splits the extracted lines at their crossings before the union
        // dissolves duplicate segments.
        var ss = new GeometryNoder(pm).Node(ts).Cast<IGeometry>().ToList();
        var op = region.MultiPolygon().Factory.BuildGeometry(ss).Union();
        var ntsPolygonizer = new Polygonizer();
        ntsPolygonizer.Add(op);
        var pols = ntsPolygonizer.GetPolygons();

        return CreateValrefenRegionFromNtsGeometry(region.MultiPolygon().Factory.CreateMultiPolygon(GeometryFactory.ToPolygonArray(pols)));
    }

    internal static IMultiPolygon CreateNtsMultiPolygonFromValrefenRegion(Region3 region)
    {
        var surfaces = region.Surfaces.Select(CreateNtsPolygonFromValrefenSurface).ToArray();
        return DefaultFactory.CreateMultiPolygon(surfaces);
    }

    internal static IPolygon CreateNtsPolygonFromValrefenSurface(Surface3 surface)
    {
        var shell = CreateNtsLinearRingFromValrefenPolygon(surface.Boundary);
        var holes = surface.Openings.Select(CreateNtsLinearRingFromValrefenPolygon).ToArray();
        return DefaultFactory.CreatePolygon(shell, holes);
    }

    private static ILinearRing CreateNtsLinearRingFromValrefenPolygon(Polygon3 polygon)
    {
        return DefaultFactory.CreateLinearRing(CreateNtsCoordinatesFromValrefenPolygon(polygon));
    }

    internal static IPolygon CreateNtsPolygonFromValrefenPolygon(Polygon3 polygon)
    {
        return DefaultFactory.CreatePolygon(CreateNtsCoordinatesFromValrefenPolygon(polygon));
    }

    internal static IMultiLineString CreateNtsMultiLineStringFromValrefenRegion(Region3 region)
    {
        // The array holds every ring of every surface, and c is a running index across all
        // surfaces.
        var linestrings = new ILineString[region.Surfaces.Sum(x => x.Polygons.Length)];
        int c = 0;
        foreach (var surface in region.Surfaces)
        {
            foreach (var polygon in surface.Polygons)
            {
                // Each ring becomes its own closed line string, so crossings between rings stay as
                // separate lines.
                linestrings[c] = CreateNtsLineStringFromValrefenPolygon(polygon);
                c++;
            }
        }

        return DefaultFactory.CreateMultiLineString(linestrings);
    }

    internal static IMultiLineString CreateNtsMultiLineStringFromValrefenSurface(Surface3 surface)
    {
        var linestrings = new ILineString[surface.Polygons.Length];
        for (int i = 0; i < surface.Polygons.Length; i++)
        {
            linestrings[i] = CreateNtsLineStringFromValrefenPolygon(surface.Polygons[i]);
        }

        return DefaultFactory.CreateMultiLineString(linestrings);
    }

    internal static ILineString CreateNtsLineStringFromValrefenPolygon(Polygon3 polygon)
    {
        return DefaultFactory.CreateLineString(CreateNtsCoordinatesFromValrefenPolygon(polygon));
    }

    internal static ILineString CreateNtsLineStringFromValrefenLineString(LineString3 lineString)
    {
        return DefaultFactory.CreateLineString(CreateNtsCoordinatesFromValrefenLineString(lineString));
    }

    private static Coordinate[] CreateNtsCoordinatesFromValrefenPolygon(Polygon3 polygon)
    {
        // Other Valrefen geometry libraries represent closed lines as not explicitly closed - first coordinate = last
        var c = new Coordinate[polygon.Nodes.Length + 1]; // last node is first node
        // The loop walks backwards and wraps index N to the first node. For nodes A, B, C, D it
        // produces A, D, C, B, A: the ring is reversed and explicitly closed. Z is dropped.
        for (int i = polygon.Nodes.Length; i >= 0; i--)
        {
            var node = polygon.Nodes.CircularItem(i);
            c[polygon.Nodes.Length - i] = new Coordinate(node.X, node.Y);
        }

        return c;
    }

    private static Coordinate[] CreateNtsCoordinatesFromValrefenLineString(LineString3 lineString)
    {
        // Other Valrefen geometry libraries represent closed lines as not explicitly closed - first coordinate = last
        // Same functionality as a polygon makes sense
        int nodeCount;
        // A closed line gets one extra coordinate that repeats its first node, like a polygon
        // ring; an open line keeps exactly its nodes.
        if (lineString.Closed)
        {
            nodeCount = lineString.Nodes.Length;
        }
        else
        {
            nodeCount = lineString.Nodes.Length - 1;
        }

        var c = new Coordinate[nodeCount + 1];
        // For a closed line of 3 nodes, i runs 0 to 3 and i = 3 wraps to node 0. For an open line
        // of 3 nodes, i runs 0 to 2. The order is kept and Z is preserved.
        for (int i = 0; i <= nodeCount; i++)
        {
            var node = lineString.Nodes.CircularItem(i);
            c[i] = new CoordinateZ(node.X, node.Y, node.Z);
        }

        return c;
    }

    private static IPoint CreateNtsPointFromValrefenVector(Vector3 vector)
    {
        // Z is dropped, so every relation and distance with this point is planar.
        var c = new Coordinate(vector.X, vector.Y);
        return DefaultFactory.CreatePoint(c);
    }

    private static Region3 CreateValrefenRegionFromNtsGeometry(IGeometry geometry)
    {
        // Empty results from overlay, buffer or union come back as null rather than as an empty
        // region.
        if (geometry.IsEmpty)
            return null;

        switch (geometry.GeometryType)
        {
            case "Polygon":
                return new Region3(CreateValrefenSurfaceFromNtsPolygon((IPolygon)geometry));
            case "MultiPolygon":
                return new Region3(((IMultiPolygon)geometry).Geometries.OfType<IPolygon>().Select(CreateValrefenSurfaceFromNtsPolygon).WhereNotNullValrefen());
            // Collections are converted member by member. Members that are lines, points or empty
            // yield null, are skipped, and the remaining regions are combined.
            case "GeometryCollection":
                var l2 = ((IGeometryCollection)geometry).Geometries.Select(CreateValrefenRegionFromNtsGeometry);
                return Region3.Aggregate(l2.WhereNotNullValrefen());
            default:
                // Non-areal results such as lines or points have no region form.
                return null;
        }
    }

    private static Surface3 CreateValrefenSurfaceFromNtsPolygon(IPolygon polygon)
    {
        if (polygon.IsEmpty)
            return null;

        var exteriorRing = CreateValrefenPolygonFromNtsLineString(polygon.ExteriorRing);
        // A collapsed shell discards the whole surface, holes included.
        if (exteriorRing == null)
            return null;

        // Collapsed or invalid holes are silently dropped, so the surface keeps its shell.
        var interiorRings = polygon.InteriorRings.Select(CreateValrefenPolygonFromNtsLineString).WhereNotNullValrefen();
        var surface = new Surface3(exteriorRing, interiorRings);
        return surface;
    }

    private static Polygon3 CreateValrefenPolygonFromNtsLineString(IGeometry ring)
    {
        // This is an invalid ring, e.g., a surface that collapsed into a line or a point
        if (ring.IsEmpty)
            return null;

        // Collinear ring, a surface that collapsed into a line
        if (ring.Coordinates.Length <= 3)
            return null;

        // Reversing undoes the reversal made when the ring was created, and dropping the last
        // coordinate removes the explicit closing point. A, D, C, B, A becomes A, B, C, D. Z is
        // set to 0.
        var polygon = new Polygon3(ring.Coordinates.Select(c => new Vector3(c.X, c.Y, 0)).Reverse().Take(ring.Coordinates.Length - 1));

        if (!polygon.IsValid())
            return null;

        return polygon;
    }

    private static LineString3 CreateValrefenLineStringFromNtsCoordinates(IEnumerable<Coordinate> coordinates)
    {
        // Z is taken as stored. Coordinates built from LineString3 carry real Z values, while
        // plain two-dimensional NetTopologySuite coordinates report NaN.
        return new LineString3(coordinates.Select(c => new Vector3(c.X, c.Y, c.Z)));
    }
}
