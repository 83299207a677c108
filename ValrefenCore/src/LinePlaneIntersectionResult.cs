using System.Linq;
using System.ComponentModel;

namespace Valrefen.Core
{
    /// <summary>
    /// This is a lazily evaluated record of a line crossing a planar geometry; the intersection
    /// point and distance are worked out only on first access.
    /// </summary>
    [ImmutableObject(true)]
    public class LinePlaneIntersectionResult<T> where T : IPlanar3
    {
        private Vector3? _IntersectionPoint;
        private double? _IntersectionDistance;

        public LinePlaneIntersectionResult(LineSegment3 line, T geometry, double intersectionParameter, bool lineIntersectsGeometry)
        {
            this.Line = line;
            this.Geometry = geometry;
            this.IntersectionParameter = intersectionParameter;
            this.LineIntersectsGeometry = lineIntersectsGeometry;
        }
        /// <summary>
        /// This reuses the line and parameter of an earlier plane test when narrowing the result to
        /// a more specific planar geometry.
        /// </summary>
        public LinePlaneIntersectionResult(LinePlaneIntersectionResult<Plane3> previousResult, T geometry, bool lineIntersectsGeometry)
        {
            this.Line = previousResult.Line;
            this.IntersectionParameter = previousResult.IntersectionParameter;
            this.Geometry = geometry;
            this.LineIntersectsGeometry = lineIntersectsGeometry;
        }
        public LineSegment3 Line { get; }

        /// <summary>
        /// The value of the intersection parameter for the intersection of the line and plane.
        /// Parameter along a Ray from Line.P1 to Line.P2 that intersects with the point of intersection with the Plane3. Values less than 0 or greater than 1 lie outside the LineSegment3.
        /// Set to double.NaN if there is no intersection with the plane.
        /// </summary>
        public double IntersectionParameter { get; }
        public T Geometry { get; }

        /// <summary>
        /// True if Geometry is being intersected by a line or ray. False for only a straight line.
        /// </summary>
        public bool LineIntersectsGeometry { get; }
        /// <summary>
        /// A NaN or infinite parameter means there is no intersection, so the point is null; the
        /// null is not cached and is recomputed on each access.
        /// </summary>
        public Vector3 IntersectionPoint => _IntersectionPoint ??= NumericExtensions.IsFiniteNumber(this.IntersectionParameter) ? this.Line.EvaluateParameter(this.IntersectionParameter) : null;
        /// <summary>
        /// The distance is measured from P1 and scaled by the segment length, e.g. a parameter of
        /// 0.25 on a 8-unit line gives 2.
        /// </summary>
        public double IntersectionDistance => _IntersectionDistance ??= NumericExtensions.IsFiniteNumber(this.IntersectionParameter) ? this.Line.DistanceFromP1(this.IntersectionParameter) : double.NaN;
    }
}
