// Stands in for the triangulation engines of Triangle.NET and Poly2Tri: hands the work on to NetTopologySuite.
using NetTopologySuite.Algorithm;
using NetTopologySuite.Algorithm.Locate;
using NetTopologySuite.Geometries;
using NetTopologySuite.Triangulate;
using NetTopologySuite.Triangulate.Polygon;
using NtsGeometry = NetTopologySuite.Geometries.Geometry;

namespace TriangleNet
{
    internal interface IPlanarPoint
    {
        double X { get; }
        double Y { get; }
    }

    internal static class Engine
    {
        private static readonly GeometryFactory Factory = new GeometryFactory();

        /// <summary>
        /// Triangulates the area of the shells less the holes, through the given sites; with no rings
        /// the sites' Delaunay triangulation. Triangles come back counter-clockwise; a point added on a
        /// ring edge comes from split(a, b, t).
        /// </summary>
        public static List<P[]> Triangulate<P>(IList<(IList<P> Ring, bool Hole)> rings, IList<P> sites, Func<P, P, double, P> split) where P : class, IPlanarPoint
        {
            var lookup = new Dictionary<(double, double), P>();
            foreach (var p in rings.SelectMany(r => r.Ring).Concat(sites))
                if (!lookup.ContainsKey((p.X, p.Y))) lookup[(p.X, p.Y)] = p;

            NtsGeometry triangles;
            if (rings.Count == 0)
            {
                var builder = new DelaunayTriangulationBuilder();
                builder.SetSites(Points(sites));
                triangles = builder.GetTriangles(Factory);
            }
            else
            {
                var holes = rings.Where(r => r.Hole).Select(r => Ring(r.Ring)).ToList();
                var polygons = rings.Where(r => !r.Hole).Select(r =>
                {
                    var shell = Factory.CreatePolygon(Ring(r.Ring));
                    return Factory.CreatePolygon(shell.Shell, holes.Where(h => shell.Contains(Factory.CreatePolygon(h).InteriorPoint)).ToArray());
                }).ToArray();
                NtsGeometry area = Factory.CreateMultiPolygon(polygons);
                if (sites.Count == 0)
                {
                    triangles = ConstrainedDelaunayTriangulator.Triangulate(area);
                }
                else
                {
                    var builder = new ConformingDelaunayTriangulationBuilder { Constraints = area, Tolerance = 0 };
                    builder.SetSites(Points(sites));
                    var locator = new IndexedPointInAreaLocator(area);
                    var all = builder.GetTriangles(Factory);
                    triangles = Factory.BuildGeometry(Enumerable.Range(0, all.NumGeometries).Select(all.GetGeometryN)
                        .Where(t => locator.Locate(t.Centroid.Coordinate) == Location.Interior).ToList());
                }
            }

            var edges = rings.SelectMany(r => r.Ring.Select((p, i) => (A: p, B: r.Ring[(i + 1) % r.Ring.Count]))).ToList();
            var result = new List<P[]>();
            for (int i = 0; i < triangles.NumGeometries; i++)
            {
                var c = triangles.GetGeometryN(i).Coordinates;
                if (c.Length < 3) continue;
                var corners = new[] { Find(c[0]), Find(c[1]), Find(c[2]) };
                if (Orientation.Index(c[0], c[1], c[2]) == OrientationIndex.Clockwise)
                    (corners[1], corners[2]) = (corners[2], corners[1]);
                result.Add(corners);
            }
            return result;

            P Find(Coordinate c)
            {
                if (lookup.TryGetValue((c.X, c.Y), out var p)) return p;
                // A point the triangulation added on a ring edge takes its place along the nearest edge.
                var edge = edges.OrderBy(e => new LineSegment(e.A.X, e.A.Y, e.B.X, e.B.Y).Distance(c)).First();
                var t = Math.Max(0, Math.Min(1, new LineSegment(edge.A.X, edge.A.Y, edge.B.X, edge.B.Y).ProjectionFactor(c)));
                return lookup[(c.X, c.Y)] = split(edge.A, edge.B, t);
            }
        }

        private static LinearRing Ring<P>(IList<P> points) where P : IPlanarPoint
        {
            var coordinates = points.Select(p => new Coordinate(p.X, p.Y)).ToList();
            if (!coordinates[0].Equals2D(coordinates[coordinates.Count - 1])) coordinates.Add(coordinates[0].Copy());
            return Factory.CreateLinearRing(coordinates.ToArray());
        }

        private static MultiPoint Points<P>(IList<P> points) where P : IPlanarPoint
        {
            return Factory.CreateMultiPointFromCoords(points.Select(p => new Coordinate(p.X, p.Y)).ToArray());
        }
    }
}
