using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// An immutable plane of the points p with UnitNormal · p = DistanceFromOrigin.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class Plane3 : IPlanar3
    {
        [DataMember(Name = "UnitNormal")]
        private Vector3 _UnitNormal;
        [DataMember(Name = "DistanceFromOrigin")]
        private double _DistanceFromOrigin;

        /// <summary>
        /// The empty plane has a zero normal, so every point is at distance 0 and no line crosses it.
        /// </summary>
        public Plane3()
            : this(Vector3.Origin, 0)
        {
        }

        public Plane3(Vector3 normal, double distanceFromOrigin)
        {
            _UnitNormal = normal.Unit();
            _DistanceFromOrigin = distanceFromOrigin;
        }

        public Plane3(Vector3 normal, Vector3 point)
            : this(normal, Vector3.DotProduct(normal.Unit(), point))
        {
        }

        public Vector3 UnitNormal => _UnitNormal;
        public double DistanceFromOrigin => _DistanceFromOrigin;

        /// <summary>
        /// The point of the plane nearest the origin.
        /// </summary>
        public Vector3 Point => _UnitNormal * _DistanceFromOrigin;

        Plane3 IPlanar3.Plane => this;

        /// <summary>
        /// The signed distance, positive on the side the normal points to.
        /// </summary>
        public double DistanceToPoint(Vector3 point) => Vector3.DotProduct(_UnitNormal, point) - _DistanceFromOrigin;

        /// <summary>
        /// The parameter is NaN for a line parallel to the plane. The mode limits where the line
        /// counts as crossing; onPointIntersects decides whether a crossing exactly at the end
        /// points (parameter 0 or 1) counts.
        /// </summary>
        public LinePlaneIntersectionResult<Plane3> Intersect(LineSegment3 line, LineSegment3.LineMode mode, bool onPointIntersects)
        {
            double denominator = Vector3.DotProduct(_UnitNormal, line.Direction);
            double parameter = denominator == 0 ? double.NaN : (_DistanceFromOrigin - Vector3.DotProduct(_UnitNormal, line.P1)) / denominator;
            bool intersects = !double.IsNaN(parameter) && mode switch
            {
                LineSegment3.LineMode.Segment => onPointIntersects ? parameter >= 0 && parameter <= 1 : parameter > 0 && parameter < 1,
                LineSegment3.LineMode.Ray => onPointIntersects ? parameter >= 0 : parameter > 0,
                _ => true
            };
            return new LinePlaneIntersectionResult<Plane3>(line, this, parameter, intersects);
        }
    }
}
