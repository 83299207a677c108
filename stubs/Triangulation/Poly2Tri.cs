// Stands in for Poly2Tri: the calls Triangulator.cs makes, handed on to NetTopologySuite.
using TriangleNet;

namespace Poly2Tri
{
    public class Point2D
    {
        public Point2D(double x, double y)
        {
            X = x;
            Y = y;
        }

        public double X { get; set; }
        public double Y { get; set; }
    }

    public class TriangulationPoint : Point2D, IPlanarPoint
    {
        public TriangulationPoint(double x, double y) : base(x, y)
        {
        }
    }

    public class PolygonPoint : TriangulationPoint
    {
        public PolygonPoint(double x, double y) : base(x, y)
        {
        }
    }

    public class DelaunayTriangle
    {
        internal DelaunayTriangle(TriangulationPoint[] points)
        {
            Points = points;
        }

        public TriangulationPoint[] Points { get; }
    }

    public class PointSet
    {
        internal readonly List<TriangulationPoint> Points;

        public PointSet(IEnumerable<TriangulationPoint> points)
        {
            Points = points.ToList();
        }

        public IList<DelaunayTriangle> Triangles { get; internal set; }
    }

    public class Polygon : PointSet
    {
        internal readonly List<Polygon> Holes = new();

        public Polygon(IEnumerable<PolygonPoint> points) : base(points)
        {
        }

        internal readonly List<TriangulationPoint> SteinerPoints = new();

        public void AddHole(Polygon hole) => Holes.Add(hole);

        public void AddSteinerPoint(TriangulationPoint point) => SteinerPoints.Add(point);
    }

    public static class P2T
    {
        /// <summary>
        /// Only the given points make the triangles: a triangulation that would need a new point throws.
        /// </summary>
        public static void Triangulate(PointSet points)
        {
            var rings = new List<(IList<TriangulationPoint> Ring, bool Hole)>();
            var sites = points.Points;
            if (points is Polygon polygon)
            {
                rings.Add((polygon.Points, false));
                rings.AddRange(polygon.Holes.Select(h => ((IList<TriangulationPoint>)h.Points, true)));
                sites = polygon.SteinerPoints;
            }
            // Where the triangulation with Steiner points would need a new point on a ring edge,
            // this stub throws InvalidOperationException; Poly2Tri's own sweep never inserts
            // points of its own.
            points.Triangles = TriangleNet.Engine.Triangulate(rings, sites, (a, b, t) => throw new InvalidOperationException("The triangulation needs a point that is not in the input."))
                .Select(t => new DelaunayTriangle(t)).ToList();
        }
    }
}
