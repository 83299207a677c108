using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// An immutable box whose faces are parallel to the coordinate planes. A box built from no
    /// points runs from +infinity to -infinity, so it contains nothing and adds nothing to a union;
    /// it shows as a box of no size at the origin, so its extents are zero and its minimum,
    /// maximum, centre and corners are the origin.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class AxisAlignedBoundingBox3 : IAxisAlignedBoundingBox3
    {
        [DataMember(Name = "Minimum")]
        private Vector3 _Minimum;
        [DataMember(Name = "Maximum")]
        private Vector3 _Maximum;

        public AxisAlignedBoundingBox3(Vector3 minimum, Vector3 maximum)
        {
            _Minimum = minimum;
            _Maximum = maximum;
        }

        public AxisAlignedBoundingBox3(Vector3 point)
            : this(point, point)
        {
        }

        /// <summary>
        /// The box reaching halfSize from center along each axis.
        /// </summary>
        public AxisAlignedBoundingBox3(Vector3 center, double halfSize)
            : this(center - halfSize, center + halfSize)
        {
        }

        public AxisAlignedBoundingBox3(IAxisAlignedBoundingBox3 item)
            : this(item.BoundingBox._Minimum, item.BoundingBox._Maximum)
        {
        }

        public AxisAlignedBoundingBox3(IEnumerable<Vector3> points)
        {
            double minX = double.PositiveInfinity, minY = double.PositiveInfinity, minZ = double.PositiveInfinity;
            double maxX = double.NegativeInfinity, maxY = double.NegativeInfinity, maxZ = double.NegativeInfinity;
            foreach (Vector3 p in points.EmptyIfNullValrefen())
            {
                minX = Math.Min(minX, p.X);
                minY = Math.Min(minY, p.Y);
                minZ = Math.Min(minZ, p.Z);
                maxX = Math.Max(maxX, p.X);
                maxY = Math.Max(maxY, p.Y);
                maxZ = Math.Max(maxZ, p.Z);
            }
            _Minimum = new Vector3(minX, minY, minZ);
            _Maximum = new Vector3(maxX, maxY, maxZ);
        }

        /// <summary>
        /// The union of the boxes; null and empty boxes add nothing.
        /// </summary>
        public AxisAlignedBoundingBox3(IEnumerable<AxisAlignedBoundingBox3> boxes)
        {
            var list = boxes.EmptyIfNullValrefen().WhereNotNullValrefen().ToList();
            _Minimum = new AxisAlignedBoundingBox3(list.Select(b => b._Minimum))._Minimum;
            _Maximum = new AxisAlignedBoundingBox3(list.Select(b => b._Maximum))._Maximum;
        }

        public AxisAlignedBoundingBox3(IEnumerable<IAxisAlignedBoundingBox3> items)
            : this(items.EmptyIfNullValrefen().Select(i => i?.BoundingBox))
        {
        }

        public Vector3 Minimum => _Minimum.X > _Maximum.X ? Vector3.Origin : _Minimum;
        public Vector3 Maximum => _Minimum.X > _Maximum.X ? Vector3.Origin : _Maximum;
        public Vector3 Extents => Maximum - Minimum;
        public Vector3 Center => Vector3.MidPoint(Minimum, Maximum);

        AxisAlignedBoundingBox3 IAxisAlignedBoundingBox3.BoundingBox => this;

        /// <summary>
        /// The box grown on each side by the matching component of distance.
        /// </summary>
        public AxisAlignedBoundingBox3 Buffer(Vector3 distance) => new AxisAlignedBoundingBox3(_Minimum - distance, _Maximum + distance);

        public SurfaceMesh3 Geometry() => SurfaceMesh3.CreateCuboid(Extents, Center);

        /// <summary>
        /// The eight corners, bottom (minimum Z) face first.
        /// </summary>
        public IEnumerable<Vector3> Nodes()
        {
            foreach (double z in new[] { Minimum.Z, Maximum.Z })
            {
                yield return new Vector3(Minimum.X, Minimum.Y, z);
                yield return new Vector3(Maximum.X, Minimum.Y, z);
                yield return new Vector3(Maximum.X, Maximum.Y, z);
                yield return new Vector3(Minimum.X, Maximum.Y, z);
            }
        }

        /// <summary>
        /// The twelve edges: the bottom loop, the top loop and the four verticals.
        /// </summary>
        public IEnumerable<LineSegment3> Edges()
        {
            var n = Nodes().ToArray();
            for (int i = 0; i < 4; i++)
            {
                yield return new LineSegment3(n[i], n[(i + 1) % 4]);
                yield return new LineSegment3(n[i + 4], n[((i + 1) % 4) + 4]);
                yield return new LineSegment3(n[i], n[i + 4]);
            }
        }

        public bool Contains(AxisAlignedBoundingBox3 box) => ContainsInclusiveExact(box._Minimum) && ContainsInclusiveExact(box._Maximum);

        public bool ContainsInclusiveExact(Vector3 p) =>
            p.X >= _Minimum.X && p.X <= _Maximum.X && p.Y >= _Minimum.Y && p.Y <= _Maximum.Y && p.Z >= _Minimum.Z && p.Z <= _Maximum.Z;

        /// <summary>
        /// Inclusive containment in the box grown by spread on every side.
        /// </summary>
        public bool ContainsInclusiveExact(Vector3 p, double spread) =>
            p.X >= _Minimum.X - spread && p.X <= _Maximum.X + spread && p.Y >= _Minimum.Y - spread && p.Y <= _Maximum.Y + spread && p.Z >= _Minimum.Z - spread && p.Z <= _Maximum.Z + spread;

        public bool ContainsExclusiveExact(Vector3 p) =>
            p.X > _Minimum.X && p.X < _Maximum.X && p.Y > _Minimum.Y && p.Y < _Maximum.Y && p.Z > _Minimum.Z && p.Z < _Maximum.Z;

        public bool ContainsInclusiveFuzzy(Vector3 p) => ContainsInclusiveFuzzy(p.ToVector2()) && InclusiveFuzzy(p.Z, _Minimum.Z, _Maximum.Z);

        /// <summary>
        /// The 2D forms test X and Y only, with values almost equal to an edge counting as on it.
        /// </summary>
        public bool ContainsInclusiveFuzzy(Vector2 p) => InclusiveFuzzy(p.X, _Minimum.X, _Maximum.X) && InclusiveFuzzy(p.Y, _Minimum.Y, _Maximum.Y);

        public bool ContainsExclusiveFuzzy(Vector2 p) => ExclusiveFuzzy(p.X, _Minimum.X, _Maximum.X) && ExclusiveFuzzy(p.Y, _Minimum.Y, _Maximum.Y);

        private static bool InclusiveFuzzy(double value, double minimum, double maximum) =>
            (value >= minimum || value.AlmostEquals(minimum)) && (value <= maximum || value.AlmostEquals(maximum));

        private static bool ExclusiveFuzzy(double value, double minimum, double maximum) =>
            value > minimum && value < maximum && !value.AlmostEquals(minimum) && !value.AlmostEquals(maximum);

        /// <summary>
        /// Slab test of the line against the box; the mode limits the line parameter to [0, 1]
        /// for a segment and to [0, infinity) for a ray.
        /// </summary>
        public bool Intersects(LineSegment3 line, LineSegment3.LineMode mode)
        {
            double tMin = mode == LineSegment3.LineMode.Line ? double.NegativeInfinity : 0;
            double tMax = mode == LineSegment3.LineMode.Segment ? 1 : double.PositiveInfinity;
            foreach (var axis in new[] { Vector3.Component.X, Vector3.Component.Y, Vector3.Component.Z })
            {
                double origin = line.P1[axis];
                double direction = line.Direction[axis];
                double minimum = _Minimum[axis];
                double maximum = _Maximum[axis];
                if (direction == 0)
                {
                    if (origin < minimum || origin > maximum)
                        return false;
                    continue;
                }
                double t1 = (minimum - origin) / direction;
                double t2 = (maximum - origin) / direction;
                tMin = Math.Max(tMin, Math.Min(t1, t2));
                tMax = Math.Min(tMax, Math.Max(t1, t2));
                if (tMin > tMax)
                    return false;
            }
            return true;
        }
    }
}
