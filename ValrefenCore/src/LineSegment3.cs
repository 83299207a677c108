/*
 * Models a directed 3D segment from P1 to P2 and answers closest-point questions against it,
 * treating it as a bounded segment, a ray from P1, or an infinite line. Direction, length,
 * bounding box and similar values are computed on first read and kept in nullable fields; the
 * endpoints are assigned only in the constructor. The parameter form P1 + t·Direction links
 * everything: point and line queries solve for t, limit it according to LineMode, then evaluate
 * it. Equality compares the endpoints in order, and the hash is cached on first use.
 */
using CommunityToolkit.Mvvm.DependencyInjection;
using Valrefen.Core.Extensions;
using Valrefen.Core.DataContractCaching;
using Valrefen.Core.OsgbExtensions;
using System;
using System.ComponentModel;
using System.Linq;
using static Valrefen.Core.LineSegment3;

namespace Valrefen.Core
{
    #region GeometricLine
    [ImmutableObject(true)]
    [System.Runtime.Serialization.DataContract(Namespace = "")]
    public class LineSegment3 : IEquatable<LineSegment3>, IAxisAlignedBoundingBox3
    {
        /// <summary>
        /// Selects how far a parameter may range: Segment keeps it in [0, 1], Ray only forbids
        /// values below 0, and Line leaves it unbounded.
        /// </summary>
        public enum LineMode
        {
            Segment,
            Ray,
            Line
        }
        /// <summary>
        /// Only the two endpoints are data members; the cached fields below are not serialized, so
        /// after deserialization they start out null and are recomputed on first read.
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "P1")]
        private Vector3 _P1;
        [System.Runtime.Serialization.DataMember(Name = "P2")]
        private Vector3 _P2;

        // Properties calculated from input properties.
        private Vector3 _Direction;
        private Vector3 _DirectionUnit;
        private Vector3 _InverseDirection;
        private Vector3 _InverseDirectionUnit;
        private double? _Length;
        private double? _LengthSquared;
        private AxisAlignedBoundingBox3 _BoundingBox;
        private LineSegment3Computations _Computations;
        // Cache for GetHashCode
        private int? _hashCodeCache = null;

        public Vector3 P1 => _P1;
        public Vector3 P2 => _P2;

        public LineSegment3()
        {

        }
        public LineSegment3(Vector3 p1, Vector3 p2)
        {
            _P1 = p1;
            _P2 = p2;
        }

        /// <summary>
        /// Each lazy property fills its field on the first read and later reads reuse it. Direction
        /// is not normalized, so parameter 1 lands exactly on P2.
        /// </summary>
        public Vector3 Direction => _Direction ??= this.P2 - this.P1;
        public Vector3 DirectionUnit => _DirectionUnit ??= this.Direction.Unit();
        public Vector3 InverseDirection => _InverseDirection ??= this.Direction.Inverse();
        public Vector3 InverseDirectionUnit => _InverseDirectionUnit ??= this.InverseDirection.Unit();
        /// <summary>
        /// Length is derived from LengthSquared, so the dot product is done once; P1 (0,0,0) and P2
        /// (3,4,0) give 25, then 5.
        /// </summary>
        public double Length => _Length ??= Math.Sqrt(this.LengthSquared);
        public double LengthSquared => _LengthSquared ??= this.Direction.MagnitudeSquared();
        public AxisAlignedBoundingBox3 BoundingBox => _BoundingBox ??= new AxisAlignedBoundingBox3([_P1, _P2]);
        /// <summary>
        /// For two points the box centre equals their average, so this is the segment's midpoint.
        /// </summary>
        public Vector3 MidPoint => this.BoundingBox.Center;

        public LineSegment3Computations Computations => _Computations ??= new LineSegment3Computations(this);

        /// <summary>
        /// Parameter 0 gives P1 and 1 gives P2; with P1 (0,0,0) and P2 (2,0,0), 0.5 gives (1,0,0)
        /// and 1.5 gives (3,0,0), beyond the segment. No clamping is done here.
        /// </summary>
        public Vector3 EvaluateParameter(double parameter)
        {
            return this.P1 + (parameter * this.Direction);
        }
        /// <summary>
        /// Steps along the unit direction, so distance is in world units: on the same
        /// (0,0,0)-(2,0,0) segment, distance 1 gives (1,0,0).
        /// </summary>
        public Vector3 EvaluateDistance(double distance)
        {
            return this.P1 + (distance * this.DirectionUnit);
        }
        /// <summary>
        /// Converts a parameter to a signed distance; with Length 2, parameter 0.25 is 0.5 from P1,
        /// and DistanceFromP2 gives 1.5 for the same parameter.
        /// </summary>
        public double DistanceFromP1(double parameter)
        {
            return this.Length * parameter;
        }
        public double DistanceFromP2(double parameter)
        {
            return this.Length * (1 - parameter);
        }

        public LineSegment3 Transform(Transform3 transformation)
        {
            return new LineSegment3(P1.Transform(transformation), P2.Transform(transformation));
        }
        /// <summary>
        /// Swapping the endpoints flips Direction; LineLineDistanceSegment uses this to keep its
        /// result running from lineA to lineB.
        /// </summary>
        public LineSegment3 Reverse()
        {
            return new LineSegment3(P2, P1);
        }
        public LineSegment3 LineLineDistanceSegment(LineSegment3 line, LineSegment3.LineMode mode)
        {
            return LineSegment3.LineLineDistanceSegment(this, line, mode);
        }
        /// <summary>
        /// Finds the points on two lines that have the shortest possible distance between them.
        /// </summary>
        public static LineSegment3 LineLineDistanceSegment(LineSegment3 lineA, LineSegment3 lineB, LineSegment3.LineMode mode)
        {
            // The result always starts on lineA and ends on lineB, so its Length is the gap
            // between them. a is the dot product of the two directions and is reused by the
            // determinant and both parameter formulas.
            double a = Vector3.DotProduct(lineA.Direction, lineB.Direction);
            double lineALengthSquared = lineA.LengthSquared;
            double lineBLengthSquared = lineB.LengthSquared;

            // Point-point case.
            if (lineALengthSquared == 0d && lineBLengthSquared == 0d)
            {
                // Both inputs are single points, so the gap is simply the segment joining them.
                return new LineSegment3(lineA.P1, lineB.P1);
            }
            // lineA is point, lineB is segment.
            if (lineALengthSquared == 0)
            {
                return PointLineDistanceSegment(lineA.P1, lineB, mode);
            }
            // lineB is point, lineA is segment.
            if (lineBLengthSquared == 0)
            {
                // The helper returns a segment that starts at lineB's point, so it is reversed to
                // start on lineA.
                LineSegment3 reverseResult = PointLineDistanceSegment(lineB.P1, lineA, mode);
                return reverseResult.Reverse();
            }
            // Equals |dA|²|dB|² − (dA·dB)², which is zero exactly when the directions are
            // parallel; the general formulas below divide by it.
            double determinant = (lineALengthSquared * lineBLengthSquared) - (a * a);

            // Handle parallel lines.
            if (determinant.AlmostEquals(0d))
            {
                // Parallel case: project lineB's endpoints onto lineA, take the middle of that
                // span and drop it onto lineB. E.g. lineA (0,0,0)-(4,0,0) and lineB
                // (1,1,0)-(6,1,0) give parameters 0.25 and 1, mid 0.625 gives (2.5,0,0), which
                // lands on lineB at (2.5,1,0).
                double parameter = LineSegment3.PointLineDistanceParameter(lineB.P1, lineA, LineSegment3.LineMode.Segment);
                double parameter2 = LineSegment3.PointLineDistanceParameter(lineB.P2, lineA, LineSegment3.LineMode.Segment);
                double parameterP1 = parameter.Bound(0, 1);
                parameter2 = parameter2.Bound(0, 1);
                double midParameter = (parameterP1 + parameter2) / 2d;
                return LineSegment3.PointLineDistanceSegment(lineA.EvaluateParameter(midParameter), lineB, LineSegment3.LineMode.Segment);
            }

            // General case.
            // Second vector goes from lineB.P1 to lineA.P1
            LineSegment3 r = new LineSegment3(lineB.P1, lineA.P1);
            double lineADotR = Vector3.DotProduct(lineA.Direction, r.Direction);
            double lineBDotR = Vector3.DotProduct(lineB.Direction, r.Direction);
            // Solves for the parameters on the infinite lines whose connecting vector is
            // perpendicular to both directions. E.g. lineA (0,0,0)-(1,0,0) and lineB
            // (0.5,-1,1)-(0.5,1,1): a = 0, determinant 4, r direction (-0.5,1,-1), so s = 0.5 and
            // t = 0.5, giving (0.5,0,0) and (0.5,0,1).
            double s = ((lineBDotR * a) - (lineADotR * lineBLengthSquared)) / determinant; // parameter on lineA
            double t = (lineBDotR + (a * s)) / lineBLengthSquared; // parameter on lineB

            Vector3 pointA;
            Vector3 pointB;

            // Each parameter is then limited by mode on its own line, independently of the other.
            pointA = LineSegment3.EvaluateParameterMode(lineA, s, mode);
            pointB = LineSegment3.EvaluateParameterMode(lineB, t, mode);

            return new LineSegment3(pointA, pointB);
        }
        /// <summary>
        /// Clamping returns the endpoint itself rather than evaluating the bound, so a clamped
        /// result equals P1 or P2 exactly.
        /// </summary>
        private static Vector3 EvaluateParameterMode(LineSegment3 line, double parameter, LineSegment3.LineMode mode)
        {
            switch (mode)
            {
                case LineSegment3.LineMode.Segment:
                    {
                        if (parameter <= 0d)
                        {
                            return line.P1;
                        }
                        if (parameter >= 1d)
                        {
                            return line.P2;
                        }
                        return line.EvaluateParameter(parameter);
                    }
                case LineSegment3.LineMode.Ray:
                    {
                        if (parameter <= 0)
                        {
                            return line.P1;
                        }
                        return line.EvaluateParameter(parameter);
                    }
                case LineSegment3.LineMode.Line:
                // Any other enum value gets the unbounded Line behaviour.
                default:
                    {
                        return line.EvaluateParameter(parameter);
                    }
            }
        }

        public LineSegment3 PointLineDistanceSegment(Vector3 point) => PointLineDistanceSegment(point, LineSegment3.LineMode.Segment);

        public LineSegment3 PointLineDistanceSegment(Vector3 point, LineSegment3.LineMode mode)
        {
            return LineSegment3.PointLineDistanceSegment(point, this, mode);
        }
        public Vector3 PointLineDistancePoint(Vector3 point, LineSegment3.LineMode mode)
        {
            return LineSegment3.PointLineDistancePoint(point, this, mode);
        }
        public double PointLineDistanceParameter(Vector3 point, LineSegment3.LineMode mode)
        {
            return LineSegment3.PointLineDistanceParameter(point, this, mode);
        }
        /// <summary>
        /// The result runs from the query point to its closest point, so its Length is the
        /// distance.
        /// </summary>
        public static LineSegment3 PointLineDistanceSegment(Vector3 point, LineSegment3 line, LineSegment3.LineMode mode)
        {
            return new LineSegment3(point, LineSegment3.PointLineDistancePoint(point, line, mode));
        }
        /// <summary>
        /// Returns the point on the Line that's closest to the reference point in the specified mode.
        /// </summary>
        public static Vector3 PointLineDistancePoint(Vector3 point, LineSegment3 line, LineSegment3.LineMode mode)
        {
            return line.EvaluateParameter(LineSegment3.PointLineDistanceParameter(point, line, mode));
        }
        public static double PointLineDistanceParameter(Vector3 point, LineSegment3 line, LineSegment3.LineMode mode)
        {
            // Projects point − P1 onto Direction; dividing the dot product by LengthSquared gives
            // the parameter, and clamping compares the raw dot product with 0 and LengthSquared
            // before dividing. E.g. line (0,0,0)-(2,0,0) and point (3,1,0): dot 6, LengthSquared
            // 4, so Segment returns 1 while Ray and Line return 1.5; point (-1,1,0) gives dot -2,
            // so Segment and Ray return 0 and Line returns -0.5.
            Vector3 a = point - line.P1;
            double dotProduct = Vector3.DotProduct(line.Direction, a);
            if (mode == LineSegment3.LineMode.Segment || mode == LineSegment3.LineMode.Ray)
            {
                if (dotProduct <= 0)
                {
                    return 0;
                }
            }
            if (mode == LineSegment3.LineMode.Segment)
            {
                if (dotProduct >= line.LengthSquared)
                {
                    return 1;
                }
            }
            return dotProduct / line.LengthSquared;
        }

        public bool IsPointOnLine(Vector3 point, LineSegment3.LineMode mode)
        {
            return LineSegment3.IsPointOnLine(point, this, mode);
        }
        public static bool IsPointOnLine(Vector3 point, LineSegment3 line, LineSegment3.LineMode mode)
        {
            // The bounding-box test comes first as a cheap reject. It uses exact containment and
            // applies only in Segment mode, since Ray and Line modes extend beyond the segment's box.
            return (mode != LineSegment3.LineMode.Segment || line.BoundingBox.ContainsInclusiveExact(point)) && LineSegment3.PointLineDistanceSegment(point, line, mode).LengthSquared.AlmostEquals(0d);
        }

        public override string ToString()
        {
            return $"{this.P1}, {this.P2}";
        }

        #region Equatable Support
        /// <summary>
        /// The exact-type check means an instance of a derived type never equals a LineSegment3,
        /// even with the same endpoints.
        /// </summary>
        public override bool Equals(object? other)
        {
            if (ReferenceEquals(this, other))
                return true;

            if (other is null || GetType() != other.GetType())
                return false;

            return Equals((LineSegment3)other);
        }

        /// <summary>
        /// Endpoints are compared in order, P1 with P1 and P2 with P2, so a segment and its Reverse
        /// are equal only when both comparisons succeed.
        /// </summary>
        public bool Equals(LineSegment3? other)
        {
            if (other is null)
                return false;

            if (ReferenceEquals(this, other))
                return true;

            MemberwiseSingleObjectComparer comparer = new();

            if (!comparer.Equals(_P1, other._P1)) return false;
            if (!comparer.Equals(_P2, other._P2)) return false;

            return true;
        }

        /// <summary>
        /// Computed once and stored; P1 and P2 are assigned only in the constructor, so the stored
        /// value stays current. Null endpoints contribute 0.
        /// </summary>
        public override int GetHashCode()
        {
            if (_hashCodeCache is not null)
                return _hashCodeCache.Value;

            _hashCodeCache = HashCodeCreator.Create(
                _P1?.GetHashCode() ?? 0,
                _P2?.GetHashCode() ?? 0
                );
            return _hashCodeCache.Value;
        }
        #endregion
    }
    #endregion
}
