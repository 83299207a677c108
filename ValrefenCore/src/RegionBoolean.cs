/*
 * Performs boolean operations and self-merges on coplanar 3D regions by moving them onto the XY
 * plane, running one of two 2D engines chosen by the static Mode, and mapping the result back with
 * the inverse transform. The PolyBoolean path turns each surface into a polygon of contours, with
 * the boundary first and openings after, then rebuilds Surface3 objects at z = 0 from the result.
 * The NetTopologySuite path hands Region3 values to the NetTopologySuite class directly.
 * Exceptions are logged and become null, and the three-argument Merge retries a null result once
 * in the other mode.
 */
using ComplexA5.PolyBoolean.c30;
using Valrefen.Core.PolyBoolean;
using System;
using System.Linq;

namespace Valrefen.Core;

public static class RegionBoolean
{
    public enum RegionBooleanMode
    {
        PolyBoolean,
        NetTopologySuite
    }

    /// <summary>
    /// Process-wide engine selector read by Merge and SelfMerge; it starts on NetTopologySuite.
    /// </summary>
    public static RegionBooleanMode Mode { get; set; } = RegionBooleanMode.NetTopologySuite;

    public static void ToggleMode()
    {
        if (Mode == RegionBooleanMode.PolyBoolean) Mode = RegionBooleanMode.NetTopologySuite; else Mode = RegionBooleanMode.PolyBoolean;
    }

    /// <summary>
    /// Tries the current engine, and on a null result switches Mode, retries once and switches
    /// back. Because Mode is static, any other reader sees the other engine while the retry runs.
    /// Non-parallel normals give null in both modes, so they cost two attempts.
    /// </summary>
    internal static Region3 Merge(Region3 a, Region3 b, GeometryBooleanOperation operation)
    {
        var result = Merge(a, b, operation, false, false);
        if (result is null)
        {
            ToggleMode();
            result = Merge(a, b, operation, false, false);
            ToggleMode();
        }
        return result;
    }
    /// <summary>
    /// Opposite normals are accepted by reversing b, so both inputs share a's orientation before
    /// the transform. Normals that are neither equal nor opposite return null without logging.
    /// </summary>
    internal static Region3 Merge(Region3 a, Region3 b, GeometryBooleanOperation operation, bool selfMergeBeforeOperation, bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
    {
        try
        {
            if (a.UnitNormal == -b.UnitNormal)
            {
                b = b.Reverse();
            }
            else if (a.UnitNormal != b.UnitNormal)
            {
                return null;
            }

            // One transform is computed from both regions so they keep their relative position in
            // the plane, and its inverse restores the original placement of the result.
            var transform = CalculateTransformToXYPlane(a, b);
            if (!transform.IsIdentity)
            {
                a = a.Transform(transform);
                b = b.Transform(transform);
            }

            Region3 result;
            switch (Mode)
            {
                case RegionBooleanMode.PolyBoolean:
                    result = MergeSurfacesPolyBoolean(a, b, operation, selfMergeBeforeOperation, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
                    break;
                case RegionBooleanMode.NetTopologySuite:
                    result = MergeSurfacesNetTopologySuite(a, b, operation, selfMergeBeforeOperation, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            // The null-conditional keeps a null engine result null instead of throwing.
            result = result?.Transform(transform.Inverse);

            return result;
        }
        catch (Exception ex)
        {
            ex.Log(ExceptionMode.LogAndReport, "Could not merge regions.");
            return null;
        }
    }
    internal static Region3 SelfMerge(Region3 region, bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
    {
        try
        {
            // An empty region returns null rather than reaching an engine with nothing to merge.
            if (region.Surfaces.Length == 0) return null;
            var transform = CalculateTransformToXYPlane(region);
            if (!transform.IsIdentity) region = region.Transform(transform);

            Region3 result;

            switch (Mode)
            {
                case RegionBooleanMode.PolyBoolean:
                    // The PolyBoolean self-merge yields a PolyBooleanRegion, so it is converted
                    // back to Region3 here. The NetTopologySuite branch already returns a Region3.
                    result = CreateRegion(SelfMergeInternalPolyBoolean(region, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries));
                    break;
                case RegionBooleanMode.NetTopologySuite:
                    result = SelfMergeInternalNetTopologySuite(region, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            result = result?.Transform(transform.Inverse);

            return result;
        }
        catch (Exception ex)
        {
            ex.Log(ExceptionMode.LogAndReport, "Could not self merge regions.");
            return null;
        }
    }
    private static Region3 MergeSurfacesPolyBoolean(Region3 a, Region3 b, GeometryBooleanOperation operation, bool selfMergeBeforeOperation, bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
    {
        PolyBooleanRegion regionA, regionB;
        // With self-merge, each input is normalized first. Otherwise boundaries and openings go in
        // unreversed as given.
        if (selfMergeBeforeOperation)
        {
            regionA = SelfMergeInternalPolyBoolean(a, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
            regionB = SelfMergeInternalPolyBoolean(b, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
        }
        else
        {
            regionA = CreatePolyBooleanRegion(a, true, true, false);
            regionB = CreatePolyBooleanRegion(b, true, true, false);
        }

        var mergedRegion = DoBooleanOperation(regionA, regionB, operation);

        return CreateRegion(mergedRegion);
    }
    /// <summary>
    /// When openings may stick out past their boundary, boundaries and reversed openings are built
    /// separately and the openings are subtracted, so only the part that overlaps the boundary is
    /// cut away. Either way the result is intersected with the boundary bounding rectangle.
    /// Geometrically that leaves the area unchanged but passes it through the boolean operation
    /// once. A null openings region means no surface had any opening.
    /// </summary>
    private static PolyBooleanRegion SelfMergeInternalPolyBoolean(Region3 region, bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
    {
        PolyBooleanRegion result;
        if (surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
        {
            var boundaries = CreatePolyBooleanRegion(region, true, false, false);
            var openings = CreatePolyBooleanRegion(region, false, true, true);
            var boundingBox = CreatePolyBooleanBoundingRegion(boundaries);

            if (openings is null)
            {
                result = DoBooleanOperation(boundaries, boundingBox, GeometryBooleanOperation.And);
            }
            else
            {
                result = DoBooleanOperation(DoBooleanOperation(boundaries, openings, GeometryBooleanOperation.Subtract), boundingBox, GeometryBooleanOperation.And);
            }
        }
        else
        {
            var boundariesAndOpenings = CreatePolyBooleanRegion(region, true, true, false);
            var boundingBox = CreatePolyBooleanBoundingRegion(boundariesAndOpenings);
            result = DoBooleanOperation(boundariesAndOpenings, boundingBox, GeometryBooleanOperation.And);
        }

        return result;
    }
    private static Region3 MergeSurfacesNetTopologySuite(Region3 a, Region3 b, GeometryBooleanOperation operation, bool selfMergeBeforeOperation, bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
    {
        if (selfMergeBeforeOperation)
        {
            var regionA = SelfMergeInternalNetTopologySuite(a, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
            var regionB = SelfMergeInternalNetTopologySuite(b, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
            return NetTopologySuite.MergeRegions(regionA, regionB, operation);
        }
        else
        {
            return NetTopologySuite.MergeRegions(a, b, operation);
        }
    }
    private static Region3 SelfMergeInternalNetTopologySuite(Region3 region, bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
    {
        // Boundaries are self-merged alone and openings are then subtracted, mirroring the
        // PolyBoolean branch. With no openings the subtraction is skipped.
        if (surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
        {
            var boundaries = NetTopologySuite.SelfMergeRegion(region.Boundaries);
            if (region.Openings.Surfaces.Length == 0) return boundaries;
            return NetTopologySuite.MergeRegions(boundaries, region.Openings, GeometryBooleanOperation.Subtract);
        }
        else
        {
            return NetTopologySuite.SelfMergeRegion(region);
        }
    }
    /// <summary>
    /// Builds a transform that rotates the first region's normal onto +Z and then moves the box
    /// center. The center is rotated too, so the move starts from its post-rotation position. The
    /// two largest in-plane extents choose which center coordinates become the target's x and y.
    /// Example with normal Z and box Maximum (10,4,2): diagonal is (10,4,0), sorted [0,4,10], so x
    /// = Center.X and y = Center.Y, with target (Center.X, Center.Y, 0).
    /// </summary>
    public static Transform3 CalculateTransformToXYPlane(params Region3[] coplanarRegions)
    {
        var unitNormal = coplanarRegions[0].UnitNormal;
        var axisAlignedBoundingBox = new AxisAlignedBoundingBox3(coplanarRegions);
        // Multiplying by (1,1,1) minus the absolute normal zeroes the component along an
        // axis-aligned normal, so only in-plane extents compete in the sort.
        var diagonal = axisAlignedBoundingBox.Maximum * (new Vector3(1,1,1) - unitNormal.AbsoluteValue());
        diagonal = diagonal.AbsoluteValue();
        var diagonalValues = diagonal.Values();
        Array.Sort(diagonalValues);
        var x = 0d;
        var y = 0d;
        if (diagonal.X == diagonalValues[2] || diagonal.X == diagonalValues[1]) { x = axisAlignedBoundingBox.Center.X; }
        if (diagonal.Y == diagonalValues[2] || diagonal.Y == diagonalValues[1]) { y = axisAlignedBoundingBox.Center.Y; }
        // A zero here, whether never set or a real zero center coordinate, falls back to Center.Z.
        if (x == 0) { x = axisAlignedBoundingBox.Center.Z; }
        if (y == 0) { y = axisAlignedBoundingBox.Center.Z; }
        var translationPoint = new Vector3(x,y,0);
        var rotationPoint = axisAlignedBoundingBox.Center;
        var transform = Transform3.Identity;
        if (unitNormal != Vector3.UnitZ)
        {
            transform = transform.RotateAlign(unitNormal, Vector3.UnitZ);
            rotationPoint = axisAlignedBoundingBox.Center.Transform(transform);
        }
        transform = transform.Translate(rotationPoint, translationPoint);
        return transform;
    }

    private static Region3 CreateRegion(PolyBooleanRegion region)
    {
        if (region is null) return null;
        // UnitZ is the normal because engine output lies in the XY plane. Surfaces whose boundary
        // fails validation are dropped.
        return new Region3(region.Polygons.Select(CreateSurface).WhereNotNullValrefen(), Vector3.UnitZ);
    }
    private static Surface3 CreateSurface(PolyBooleanPolygon contours)
    {
        // The first contour is taken as the boundary and the rest as openings, matching the order
        // CreatePolyBooleanRegion writes them. An invalid boundary discards the whole surface.
        var boundary = CreatePolygon(contours.First());
        if (boundary is null) return null;
        var openings = contours.Skip(1).Select(CreatePolygon).WhereNotNullValrefen();
        return new Surface3(boundary, openings);
    }
    private static Polygon3 CreatePolygon(PolyBooleanContour contour)
    {
        // All vertices get z = 0. Contours that fail Polygon3.IsValid become null and are filtered
        // out by callers.
        var points = new Polygon3(contour.Select(vertex => new Vector3(vertex.X, vertex.Y, 0)));
        if (!points.IsValid()) return null;
        return points;
    }

    /// <summary>
    /// Each surface becomes one polygon even when no contour is added to it. The flags select
    /// boundary and opening contours, and reverse flips vertex order. Null is returned when no
    /// contour was added at all, for example openings-only with no surface having openings.
    /// </summary>
    private static PolyBooleanRegion CreatePolyBooleanRegion(Region3 region, bool boundaries, bool openings, bool reverse)
    {
        var builder = new PolyBooleanRegionBuilder();
        bool anyContoursAdded = false;

        builder.CreateNewRegion();
        foreach (var surface in region.Surfaces)
        {
            builder.AddNewPolygon();
            if (boundaries)
            {
                builder.AddNewContour();
                anyContoursAdded = true;

                if (reverse)
                {
                    foreach (var node in surface.Boundary.Nodes.Reverse())
                    {
                        builder.AddVertex(new PolyBooleanVertex(node.X, node.Y));
                    }
                }
                else
                {
                    foreach (var node in surface.Boundary.Nodes)
                    {
                        builder.AddVertex(new PolyBooleanVertex(node.X, node.Y));
                    }
                }
            }
            if (openings)
            {
                foreach (var opening in surface.Openings)
                {
                    builder.AddNewContour();
                    anyContoursAdded = true;

                    if (reverse)
                    {
                        foreach (var node in opening.Nodes.Reverse())
                        {
                            builder.AddVertex(new PolyBooleanVertex(node.X, node.Y));
                        }
                    }
                    else
                    {
                        foreach (var node in opening.Nodes)
                        {
                            builder.AddVertex(new PolyBooleanVertex(node.X, node.Y));
                        }
                    }
                }
            }
        }
        if (!anyContoursAdded) return null;
        return builder.Region;
    }
    /// <summary>
    /// Returns a single rectangle contour over the region's Min and Max in X and Y. Its vertices go
    /// minX,minY to maxX,minY to maxX,maxY to minX,maxY.
    /// </summary>
    private static PolyBooleanRegion CreatePolyBooleanBoundingRegion(PolyBooleanRegion region)
    {
        var builder = new PolyBooleanRegionBuilder();
        builder.CreateNewRegion();
        builder.AddNewPolygon();
        builder.AddNewContour();
        var minX = region.Min.X;
        var minY = region.Min.Y;
        var maxX = region.Max.X;
        var maxY = region.Max.Y;
        builder.AddVertex(new PolyBooleanVertex(minX, minY));
        builder.AddVertex(new PolyBooleanVertex(maxX, minY));
        builder.AddVertex(new PolyBooleanVertex(maxX, maxY));
        builder.AddVertex(new PolyBooleanVertex(minX, maxY));
        return builder.Region;
    }
    private static PolyBooleanRegion DoBooleanOperation(PolyBooleanRegion a, PolyBooleanRegion b, GeometryBooleanOperation operation)
    {
        // The cast maps by numeric value, so GeometryBooleanOperation members must share their
        // underlying values with the matching Operation members.
        var op = (Operation)operation;
        var factory = new PolyBooleanFactory(a, b);
        return (PolyBooleanRegion)factory.CalculateResult(op, false);
    }
}
