// Stands in for ComplexA5.PolyBoolean.c30: the Factory, Operation and region interfaces that PolyBoolean/*.cs
// and RegionBoolean.cs use; the booleans are computed by Clipper2.
using Clipper2Lib;

namespace ComplexA5.PolyBoolean.c30
{
    public enum Operation
    {
        And = 0,
        Or = 1,
        Xor = 2,
        Subtract = 4
    }

    public interface IRegionIterator
    {
        void Initialize(object region);
        bool NextPolygon();
        bool NextContour();
        bool NextVertex(out object o, out int x, out int y);
    }

    public interface IRegionBuilder
    {
        object CreateNewRegion();
        object AddNewPolygon();
        object AddNewContour();
        object AddVertex(object o, int x, int y);
        void AddTriangle(object polygon, object v1, object v2, object v3);
    }

    public class Factory
    {
        private readonly Paths64 A;
        private readonly Paths64 B;

        /// <summary>
        /// Reads both regions through the iterator. In a polygon the first contour is its boundary and
        /// the others its holes; overlapping polygons of one region count once.
        /// </summary>
        public Factory(IRegionIterator iterator, object a, object b)
        {
            A = Read(iterator, a);
            B = Read(iterator, b);
        }

        private static Paths64 Read(IRegionIterator iterator, object region)
        {
            var result = new Paths64();
            iterator.Initialize(region);
            while (iterator.NextPolygon())
            {
                var first = true;
                while (iterator.NextContour())
                {
                    var path = new Path64();
                    while (iterator.NextVertex(out _, out var x, out var y))
                        path.Add(new Point64(x, y));
                    // Boundaries wind counter-clockwise and holes clockwise, so non-zero filling
                    // subtracts each hole from its boundary.
                    if (Clipper.IsPositive(path) != first) path.Reverse();
                    result.Add(path);
                    first = false;
                }
            }
            return result;
        }

        /// <summary>
        /// Builds the result region through the builder: each outer contour starts a polygon, followed
        /// by its holes; islands inside holes start polygons of their own. Triangles are not made: the callers
        /// ask for none.
        /// </summary>
        public object CalculateResult(Operation operation, IRegionBuilder builder, bool triangulate)
        {
            var clipType = operation switch
            {
                Operation.And => ClipType.Intersection,
                Operation.Or => ClipType.Union,
                Operation.Xor => ClipType.Xor,
                Operation.Subtract => ClipType.Difference,
                _ => throw new ArgumentOutOfRangeException(nameof(operation))
            };
            var tree = new PolyTree64();
            var clipper = new Clipper64();
            clipper.AddSubject(A);
            clipper.AddClip(B);
            clipper.Execute(clipType, FillRule.NonZero, tree);

            var region = builder.CreateNewRegion();
            AddPolygons(tree, builder);
            return region;
        }

        private static void AddPolygons(PolyPath64 parent, IRegionBuilder builder)
        {
            for (int i = 0; i < parent.Count; i++)
            {
                var outer = parent[i];
                builder.AddNewPolygon();
                AddContour(outer.Polygon, true, builder);
                for (int j = 0; j < outer.Count; j++)
                    AddContour(outer[j].Polygon, false, builder);
                for (int j = 0; j < outer.Count; j++)
                    AddPolygons(outer[j], builder);
            }
        }

        private static void AddContour(Path64 path, bool outer, IRegionBuilder builder)
        {
            builder.AddNewContour();
            var points = Clipper.IsPositive(path) == outer ? path : path.AsEnumerable().Reverse();
            foreach (var point in points)
                builder.AddVertex(null, (int)point.X, (int)point.Y);
        }
    }
}
