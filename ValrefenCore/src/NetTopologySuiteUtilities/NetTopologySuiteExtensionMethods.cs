/*
 * Converts a NetTopologySuite IntersectionMatrix into a GeometrySpatialRelationship, and pulls the
 * NetTopologySuite geometries out of Region3, Surface3 and Polygon3. The dimension of each operand
 * is worked out from its runtime type, because equals, touches, crosses and overlaps need both
 * dimensions to be read from the matrix. Disjoint, intersects, within, contains, covers and
 * covered-by are read from the matrix alone. Each accessor casts to one of the INts interfaces and
 * throws InvalidCastException when the object does not implement it.
 */
using IPolygon = NetTopologySuite.Geometries.Polygon;
using ILineString = NetTopologySuite.Geometries.LineString;
using IMultiPolygon = NetTopologySuite.Geometries.MultiPolygon;
using IMultiLineString = NetTopologySuite.Geometries.MultiLineString;
using NetTopologySuite.Geometries;

namespace Valrefen.Core.NetTopologySuiteUtilities
{
    internal static class NetTopologySuiteExtensionMethods
    {
        internal static GeometrySpatialRelationship<TypeA, TypeB> ToGeometrySpatialRelationship<TypeA, TypeB>(this IntersectionMatrix relationship, TypeA geometryA, TypeB geometryB)
        {
            // Both dimensions are computed before the relationship is built, so every
            // dimension-dependent predicate below sees the same pair.
            var dimensionA = GetDimensionFromGeometry(geometryA);
            var dimensionB = GetDimensionFromGeometry(geometryB);
            
            return new GeometrySpatialRelationship<TypeA, TypeB>(
                geometryA,
                geometryB,
                relationship.IsEquals(dimensionA, dimensionB),
                relationship.IsDisjoint(),
                relationship.IsIntersects(),
                relationship.IsTouches(dimensionA, dimensionB),
                relationship.IsCrosses(dimensionA, dimensionB),
                relationship.IsWithin(),
                relationship.IsContains(),
                relationship.IsOverlaps(dimensionA, dimensionB),
                relationship.IsCovers(),
                relationship.IsCoveredBy());
        }

        /// <summary>
        /// The checks run in order and the first match wins. Any other type, or null, gives
        /// Dontcare. For example, a LineSegment3 paired with a Polygon3 gives Curve and Surface.
        /// </summary>
        private static Dimension GetDimensionFromGeometry(object geometry)
        {
            if (geometry is Region3) return Dimension.Surface;
            if (geometry is Surface3) return Dimension.Surface;
            if (geometry is Polygon3) return Dimension.Surface;
            if (geometry is LineSegment3) return Dimension.Curve;
            if (geometry is Vector3) return Dimension.Point;
            return Dimension.Dontcare;
        }

        /// <summary>
        /// Casts the region as a IMultiPolygon
        /// </summary>
        internal static IMultiPolygon MultiPolygon(this Region3 region)
        {
            return ((INtsMultiPolygon)region).MultiPolygon;
        }

        /// <summary>
        /// A Region3 can expose both a MultiPolygon and a MultiLineString, depending on which INts
        /// interfaces its runtime type implements.
        /// </summary>
        internal static IMultiLineString MultiLineString(this Region3 region)
        {
            return ((INtsMultiLineString)region).MultiLineString;
        }

        /// <summary>
        /// Casts the polygon as a Ipolygon
        /// </summary>
        internal static IPolygon Polygon(this Surface3 surface)
        {
            return ((INtsPolygon)surface).Polygon;
        }

        internal static IMultiLineString MultiLineString(this Surface3 surface)
        {
            return ((INtsMultiLineString)surface).MultiLineString;
        }

        internal static IPolygon Polygon(this Core.Polygon3 surface)
        {
            return ((INtsPolygon)surface).Polygon;
        }

        internal static ILineString LineString(this Core.Polygon3 polygon)
        {
            return ((INtsLineString)polygon).LineString;
        }
    }
}
