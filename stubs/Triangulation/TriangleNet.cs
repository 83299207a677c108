// Stands in for Triangle.NET (TriangleNet.*): the calls Triangulator.cs makes, handed on to NetTopologySuite.
// Quality limits, refinement and smoothing are accepted and left undone.
namespace TriangleNet.Geometry
{
    using TriangleNet.Meshing;

    public class Point
    {
        public Point(double x, double y)
        {
            X = x;
            Y = y;
        }

        public double X { get; }
        public double Y { get; }
    }

    public class Vertex : IPlanarPoint
    {
        public Vertex(double x, double y, int mark, double[] attributes)
        {
            X = x;
            Y = y;
            Label = mark;
            Attributes = attributes ?? new double[0];
        }

        public int ID { get; internal set; }
        public double X { get; }
        public double Y { get; }
        public int Label { get; }
        public double[] Attributes { get; }
    }

    public class Contour
    {
        public Contour(IEnumerable<Vertex> points, int marker)
        {
            Points = points.ToList();
            Marker = marker;
        }

        public List<Vertex> Points { get; }
        public int Marker { get; }
    }

    public interface IPolygon
    {
        void Add(Contour contour, bool hole);
        void Add(Contour contour, Point hole);
        void Add(Vertex vertex);
        IMesh Triangulate(ConstraintOptions options, QualityOptions quality);
    }

    public class Polygon : IPolygon
    {
        private readonly List<(IList<Vertex> Ring, bool Hole)> Rings = new();
        private readonly List<Vertex> Points;

        public Polygon(int capacity)
        {
            Points = new List<Vertex>(capacity);
        }

        public void Add(Contour contour, bool hole) => Rings.Add((contour.Points, hole));

        /// <summary>
        /// The hole point is ignored and the whole contour is taken as the hole. Triangle.NET
        /// instead removes the triangles it reaches by spreading out from that point.
        /// </summary>
        public void Add(Contour contour, Point hole) => Rings.Add((contour.Points, true));

        public void Add(Vertex vertex) => Points.Add(vertex);

        /// <summary>
        /// A vertex added on a ring edge gets the attributes interpolated along that edge.
        /// </summary>
        public IMesh Triangulate(ConstraintOptions options, QualityOptions quality)
        {
            var triangles = Engine.Triangulate(Rings, Points, (a, b, t) =>
                new Vertex(a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t, a.Label, a.Attributes.Zip(b.Attributes, (u, v) => u + (v - u) * t).ToArray()));
            return new Mesh(triangles);
        }
    }
}

namespace TriangleNet.Meshing
{
    using TriangleNet.Geometry;
    using TriangleNet.Topology;

    /// <summary>
    /// Triangle.NET's ConstraintOptions carries choices such as Convex and ConformingDelaunay. This
    /// one has no settings, and Polygon.Triangulate reads nothing from it.
    /// </summary>
    public class ConstraintOptions
    {
    }

    public class QualityOptions
    {
        public double MinimumAngle { get; set; }
        public double MaximumAngle { get; set; }
        public double MaximumArea { get; set; }
    }

    public interface IMesh
    {
        ICollection<Vertex> Vertices { get; }
        ICollection<Triangle> Triangles { get; }
        void Refine(QualityOptions quality, bool delaunay);
    }

    internal class Mesh : IMesh
    {
        public Mesh(List<Vertex[]> triangles)
        {
            var vertices = new List<Vertex>();
            var ids = new Dictionary<Vertex, int>();
            foreach (var vertex in triangles.SelectMany(t => t))
            {
                if (ids.ContainsKey(vertex)) continue;
                ids[vertex] = vertex.ID = vertices.Count;
                vertices.Add(vertex);
            }
            Vertices = vertices;
            Triangles = triangles.Select(t => new Triangle(t.Select(v => ids[v]).ToArray())).ToList();
        }

        public ICollection<Vertex> Vertices { get; }
        public ICollection<Triangle> Triangles { get; }

        public void Refine(QualityOptions quality, bool delaunay)
        {
        }
    }
}

namespace TriangleNet.Topology
{
    public class Triangle
    {
        private readonly int[] VertexIds;

        internal Triangle(int[] vertexIds)
        {
            VertexIds = vertexIds;
        }

        public int GetVertexID(int index) => VertexIds[index];
    }
}

namespace TriangleNet.Smoothing
{
    using TriangleNet.Meshing;

    public class SimpleSmoother
    {
        public void Smooth(IMesh mesh)
        {
        }
    }
}
