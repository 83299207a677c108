using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;
using IPolygon = NetTopologySuite.Geometries.Polygon;
using ILineString = NetTopologySuite.Geometries.LineString;
using JetBrains.Annotations;
using Valrefen.Core.NetTopologySuiteUtilities;
using Math = System.Math;

namespace Valrefen.Core
{
    /// <summary>
    /// An N-gon is a polygon with N vertices or "nodes." The "edge normal" at a node points to the outside of the polygon,
    /// while the "node normal" also points to the outside of the polygon but with less bias toward close edges, if any.
    /// Together, the edge normal and node normal encode whether the geometry is convex or concave (or flat) at each node.
    /// <para />Not every node in a polygon needs to be unique. Repeated nodes may appear in the list to create, for example,
    /// concave shapes around other polygons.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class Polygon3 : IEquatable<Polygon3>, IAxisAlignedBoundingBox3, IPlanar3, INtsPolygon, INtsLineString
    {
        private static readonly Vector3SinglePrecisionEqualityComparer PolygonNodeEqualityComparer =
            new Vector3SinglePrecisionEqualityComparer();

        private static readonly ValueComparerDoublePrecision ContainsPointValueComparer = new ValueComparerDoublePrecision();


        /// <summary>
        /// Constructor for serialization libraries. Do not use.
        /// </summary>
        private Polygon3()
            : this(default(Vector3[]))
        {
        }

        public Polygon3(params Vector3[] nodes)
            : this(nodes, true)
        {
        }

        public Polygon3(IEnumerable<Vector3> nodes)
            : this(nodes, true)
        {
        }

        public Polygon3(IEnumerable<Vector3> nodes, bool validateNodes)
            : this(nodes, null, null, null, validateNodes)
        {
        }

        public Polygon3(IEnumerable<Vector3> nodes, IEnumerable<double> values = null, IEnumerable<Vector2> textureCoordinates = null, IEnumerable<Color4> colors = null, bool validateNodes = true)
        {
            // With validation, repeated nodes are dropped, along with their values, texture
            // coordinates and colours. Without it, the inputs are kept as given.
            if (validateNodes)
            {
                Validate(nodes, values, textureCoordinates, colors);
            }
            else
            {
                Initialize(nodes, values, textureCoordinates, colors);
            }
        }

        private void Validate(IEnumerable<Vector3> nodes, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors)
        {
            // Null nodes still initialise, giving empty arrays, so the serialization constructor
            // gets a usable empty polygon.
            if (nodes == null)
            {
                Initialize(null, values, textureCoordinates, colors);
            }
            else if (values == null && textureCoordinates == null && colors == null)
            {
                // The HashSet records nodes already seen under single-precision equality. Only the
                // first occurrence is kept, and this happens while the filtered sequence is
                // enumerated inside Initialize.
                var traversedNodes = new HashSet<Vector3>(PolygonNodeEqualityComparer);
                var filteredNodes = nodes.Where(node => traversedNodes.Add(node));
                Initialize(filteredNodes, null, null, null);
            }
            else
            {
                var traversedNodes = new HashSet<Vector3>(PolygonNodeEqualityComparer);
                // The indices are collected once with ToList, so every per-node collection is
                // filtered by the same kept positions. This stays correct even if the side arrays
                // are shorter than the node list.
                var indicesToTake = nodes.IndicesWhere(node => traversedNodes.Add(node)).ToList();
                // "OrEmpty" is used here to avoid a lot of null checking happening after initialization

                IEnumerable<Vector3> filteredNodes = nodes.EmptyIfNullValrefen().TakeIndices(indicesToTake);
                IEnumerable<double> filteredValues = values.EmptyIfNullValrefen().TakeIndices(indicesToTake);
                IEnumerable<Vector2> filteredTextureCoordinates = textureCoordinates.EmptyIfNullValrefen().TakeIndices(indicesToTake);
                IEnumerable<Color4> filteredColors = colors.EmptyIfNullValrefen().TakeIndices(indicesToTake);
                Initialize(filteredNodes, filteredValues, filteredTextureCoordinates, filteredColors);
            }
        }

        private void Initialize(IEnumerable<Vector3> nodes, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors)
        {
            // "OrEmpty" is used here to avoid a lot of null checking happening after initialization
            _Nodes = nodes.EmptyIfNullValrefen().ToImmutableArray();
            _Values = values.EmptyIfNullValrefen().ToImmutableArray();
            _TextureCoordinates = textureCoordinates.EmptyIfNullValrefen().ToImmutableArray();
            _Colors = colors.EmptyIfNullValrefen().ToImmutableArray();
        }

        private Polygon3 ShallowCopyWith(Action<Polygon3> action)
        {
            // MemberwiseClone also copies the cached normal, area, plane, edges, bounding box and
            // hash. The geometry caches are cleared here, so the copy recomputes them from its own
            // nodes.
            var copy = (Polygon3)MemberwiseClone();
            copy._UnitNormal = null;
            copy._Plane = null;
            copy._BoundingBox = null;
            copy._Normals = default(ImmutableArray<Vector3>);
            copy._Edges = default(ImmutableArray<LineSegment3>);
            copy._Transform2D = null;
            copy._Polygon2D = null;
            copy._Polygon = null;
            copy._LineString = null;
            action(copy);
            return copy;
        }

        [DataMember(Name="Nodes")]
        private ImmutableArray<Vector3> _Nodes;
        public ImmutableArray<Vector3> Nodes => _Nodes;

        public Polygon3 WithNodes(IEnumerable<Vector3> value)
        {
            return ShallowCopyWith(copy => copy._Nodes = value.ToImmutableArray());
        }

        [DataMember(Name="Values")]
        private ImmutableArray<double> _Values;
        public ImmutableArray<double> Values => _Values;

        public Polygon3 WithValues(double value)
        {
            // The single-value overloads repeat the value once per current node, so they line up
            // with Nodes only as it stands when the call is made.
            return ShallowCopyWith(copy => copy._Values = Enumerable.Repeat(value, Nodes.Length).ToImmutableArray());
        }

        public Polygon3 WithValues(IEnumerable<double> value)
        {
            return ShallowCopyWith(copy => copy._Values = value.ToImmutableArray());
        }

        [DataMember(Name="TextureCoordinates")]
        private ImmutableArray<Vector2> _TextureCoordinates;
        public ImmutableArray<Vector2> TextureCoordinates => _TextureCoordinates;

        public Polygon3 WithTextureCoordinates(Vector2 value)
        {
            return ShallowCopyWith(copy => copy._TextureCoordinates = Enumerable.Repeat(value, Nodes.Length).ToImmutableArray());
        }

        public Polygon3 WithTextureCoordinates(IEnumerable<Vector2> value)
        {
            return ShallowCopyWith(copy => copy._TextureCoordinates = value.ToImmutableArray());
        }

        [DataMember(Name="Colors")]
        private ImmutableArray<Color4> _Colors;
        public ImmutableArray<Color4> Colors => _Colors;

        public Polygon3 WithColors(Color4 value)
        {
            return ShallowCopyWith(copy => copy._Colors = Enumerable.Repeat(value, Nodes.Length).ToImmutableArray());
        }

        public Polygon3 WithColors(IEnumerable<Color4> value)
        {
            return ShallowCopyWith(copy => copy._Colors = value.ToImmutableArray());
        }

        #region Surface Normal and Convexity

        private Vector3 _UnitNormal;
        public Vector3 UnitNormal
        {
            get
            {
                // A null cached normal means nothing has been calculated yet. Normal, area and
                // convexity are filled in together, so Area and IsConvex use the same check.
                if (_UnitNormal == null)
                {
                    CalculateUnitNormalAndArea();
                }

                return _UnitNormal;
            }
        }

        private void CalculateUnitNormalAndArea()
        {
            // Fewer than three nodes enclose no area. They get a zero normal and zero area, and
            // they count as convex.
            if (Nodes.Length < 3)
            {
                _UnitNormal = Vector3.Origin;
                _Area = 0;
                _IsConvex = true;
            }
            else
            {
                CalculateUnitNormalAndAreaNewellModified();
            }
        }

        private void CalculateUnitNormalAndAreaNewellModified()
        {
            bool tentativeConvex = Nodes.Length > 3;
            double x = 0.0, y = 0.0, z = 0.0;

            // Starts with the last node as "previous" so the first pass covers node 0 and its
            // closing neighbour; pass i then handles node i-1, and the final pass wraps "next"
            // back to node 0.
            Vector3 previous = Nodes[Nodes.Length - 1], current = Nodes[0], next = Nodes[1];
            for (var i = 1; i <= Nodes.Length; ++i)
            {
                if (i != 1)
                {
                    previous = current;
                    current = next;
                    next = i == Nodes.Length ? Nodes[0] : Nodes[i];
                }

                // Newell's method: each node adds its coordinate times the difference between its
                // neighbours, so the summed (x, y, z) is twice the area-weighted normal. For the
                // unit square (0,0,0),(1,0,0),(1,1,0),(0,1,0) only z grows, to 2, giving area 1
                // and normal +Z.
                var xx = current.Y * (next.Z - previous.Z);
                var yy = current.Z * (next.X - previous.X);
                var zz = current.X * (next.Y - previous.Y);

                x += xx;
                y += yy;
                z += zz;

                // The convexity check is skipped for triangles, which are always convex, and for
                // the first pass, where the running sums hold only one term.
                if (Nodes.Length <= 3 || i <= 1)
                {
                    continue;
                }

                // A term whose sign is opposite to the running total so far marks the polygon as
                // not convex. This is a quick test on the running sums, not a full turn-direction
                // test, so it can differ from a strict convexity check on some shapes.
                if (xx < 0.0 && x > 0.0)
                {
                    tentativeConvex = false;
                }
                else if (xx > 0.0 && x < 0.0)
                {
                    tentativeConvex = false;
                }
                else if (yy < 0.0 && y > 0.0)
                {
                    tentativeConvex = false;
                }
                else if (yy > 0.0 && y < 0.0)
                {
                    tentativeConvex = false;
                }
                else if (zz < 0.0 && z > 0.0)
                {
                    tentativeConvex = false;
                }
                else if (zz > 0.0 && z < 0.0)
                {
                    tentativeConvex = false;
                }
            }

            // Triangles are forced to convex here because the loop never sets the flag for three
            // or fewer nodes.
            if (Nodes.Length <= 3)
            {
                tentativeConvex = true;
            }

            // The length of the Newell sum is twice the area. A degenerate or collinear outline
            // gives zero, which leads to the Origin vector as normal and zero area instead of a
            // division by zero.
            var unit = Math.Sqrt(x * x + y * y + z * z);
            _UnitNormal = unit != 0 ? new Vector3(x / unit, y / unit, z / unit) : Vector3.Origin;
            _Area = unit / 2;
            _IsConvex = tentativeConvex;
        }

        private double _Area;
        public double Area
        {
            get
            {
                if (_UnitNormal == null)
                {
                    CalculateUnitNormalAndArea();
                }

                return _Area;
            }
        }

        private bool _IsConvex;
        public bool IsConvex
        {
            get
            {
                if (_UnitNormal == null)
                {
                    CalculateUnitNormalAndArea();
                }

                return _IsConvex;
            }
        }

        /// <summary>
        /// Answers whether this polygon is a rectangle within distance and angle uncertainty. The test checks for
        /// 1) Exactly four edges, and 2) The existence of one pair of perpendicular edges.
        /// <para />This method does not attempt to find the longest pair of parallel edges or attempt to guess which
        /// edges are most "correct." It also does not test whether there are different lengths of edges which would
        /// present a contradiction to the rectangle definition. There may be conditions that are not covered, for example
        /// a polygon that does have right angles but does not have planar edges, and may in that case not accurately
        /// answer that the polygon is indeed planar.
        /// </summary>
        public bool IsRectangle()
        {
            // Both the count and the perpendicular test read Edges, which is cached after the
            // first read.
            if (Edges.Count() != 4)
            {
                return false;
            }

            var directions = Edges.Select(x => x.DirectionUnit);
            // Only needs one edge perpendicular to the first edge. The first edge is compared with
            // itself too, but a direction is not perpendicular to itself.
            return directions.Any(x => Vector3.Perpendicular(directions.First(), x));
        }

        #endregion

        private Plane3 _Plane;
        /// <summary>
        /// An invalid polygon, with fewer than three nodes, gets a default plane, because
        /// Nodes.First() and the normal mean nothing there.
        /// </summary>
        public Plane3 Plane => _Plane ?? (_Plane = IsValid() ? new Plane3(UnitNormal, Nodes.First()) : new Plane3());

        private AxisAlignedBoundingBox3 _BoundingBox;
        public AxisAlignedBoundingBox3 BoundingBox => _BoundingBox ?? (_BoundingBox = new AxisAlignedBoundingBox3(Nodes));

        private ImmutableArray<Vector3> _Normals;
        public ImmutableArray<Vector3> Normals
        {
            get
            {
                // The array may have been filled with nulls by Normal(index). Any remaining null
                // forces a full recalculation of every node normal.
                if (!_Normals.IsDefaultOrEmpty && !_Normals.Any(n => n is null))
                {
                    return _Normals;
                }

                return _Normals = Enumerable.Range(0, Nodes.Length).Select(CalculateNormal).ToImmutableArray();
            }
        }

        public Vector3 Normal(int index)
        {
            // Makes a null-filled cache so single normals can be filled in lazily. SetItem
            // replaces the whole immutable array each time.
            if (_Normals.IsDefaultOrEmpty)
            {
                _Normals = Enumerable.Repeat((Vector3)null, Nodes.Length).ToImmutableArray();
            }

            if (_Normals[index] == null)
            {
                _Normals = _Normals.SetItem(index, CalculateNormal(index));
            }

            return _Normals[index];
        }

        private Vector3 CalculateNormal(int index)
        {
            // Cross product of the edge to the next node and the edge to the previous node. Its
            // length depends on the edge lengths, so it is not unit length.
            return Vector3.CrossProduct(Nodes.CircularItem(index + 1) - Nodes[index],
                                        Nodes.CircularItem(index - 1) - Nodes[index]);
        }

        private ImmutableArray<LineSegment3> _Edges;
        public ImmutableArray<LineSegment3> Edges
        {
            get
            {
                // Same lazy-cache rule as Normals: a partly filled cache from Edge(index) is
                // rebuilt in full.
                if (!_Edges.IsDefaultOrEmpty && !_Edges.Any(e => e is null))
                {
                    return _Edges;
                }

                return _Edges = Enumerable.Range(0, Nodes.Length).Select(CalculateEdge).ToImmutableArray();
            }
        }

        public LineSegment3 Edge(int index)
        {
            if (_Edges.IsDefaultOrEmpty)
            {
                _Edges = Enumerable.Repeat((LineSegment3)null, Nodes.Length).ToImmutableArray();
            }

            if (_Edges[index] is null)
            {
                _Edges = _Edges.SetItem(index, CalculateEdge(index));
            }

            return _Edges[index];
        }

        private LineSegment3 CalculateEdge(int index)
        {
            // Edge i runs from node i to node i+1, and the last edge wraps back to node 0, so
            // there are as many edges as nodes.
            return new LineSegment3(Nodes[index], Nodes.CircularItem(index + 1));
        }

        /// <summary>
        /// Consider using <see cref="LineString3.Length"/> on <see cref="ToLineString()"/> instead.
        /// </summary>
        public double Perimeter()
        {
            return Edges.Sum(e => e.Length);
        }

        public LineSegment3 LongestEdge()
        {
            return Edges.MaxBy(e => e.Length);
        }

        public LineSegment3 ShortestEdge()
        {
            return Edges.MinBy(e => e.Length);
        }

        public Polygon3 Reverse()
        {
            // Validation is turned off because the nodes were already filtered. Reversing keeps
            // every per-node value beside its own node.
            return new Polygon3(
                Nodes.Reverse(),
                Values.Reverse(),
                TextureCoordinates.Reverse(),
                Colors.Reverse(),
                false
            );
        }

        [Pure]
        public Polygon3 Transform(Transform3 transformation)
        {
            // Only the positions change. The per-node values, texture coordinates and colours stay
            // in the same order.
            return new Polygon3(Nodes.Transform(transformation), Values, TextureCoordinates, Colors, false);
        }

        public bool IsValid()
        {
            return Nodes.Length >= 3;
        }

        public bool IsSimple()
        {
            return Polygon.IsSimple;
        }

        public bool IsPlanar(double distanceTolerance)
        {
            if (Nodes.Length < 3)
            {
                return false;
            }

            // Three points always lie on one plane. With more, every node must lie within the
            // tolerance of the plane through the first node along the unit normal.
            return Nodes.Length > 3 ? Nodes.All(node => !(Plane.DistanceToPoint(node) > distanceTolerance)) : true;
        }

        private Transform3 _Transform2D;
        /// <summary>
        /// The rotation takes the polygon's plane onto XY, so the 2D containment tests can ignore
        /// Z.
        /// </summary>
        public Transform3 Transform2D => _Transform2D ?? (_Transform2D = Transform3.CreateRotationToXYPlane(UnitNormal, Plane));

        private Polygon3 _Polygon2D;
        public Polygon3 Polygon2D => _Polygon2D ?? (_Polygon2D = Transform(Transform2D));

        IPolygon INtsPolygon.Polygon => Polygon;
        private IPolygon _Polygon;

        private IPolygon Polygon => _Polygon ?? (_Polygon = NetTopologySuite.CreateNtsPolygonFromValrefenPolygon(this));

        ILineString INtsLineString.LineString => LineString;
        private ILineString _LineString;

        private ILineString LineString => _LineString ?? (_LineString = NetTopologySuite.CreateNtsLineStringFromValrefenPolygon(this));

        private static readonly double GoldenRatio = (1 + Math.Sqrt(5)) / 2;


        [Pure]
        public LinePlaneIntersectionResult<Polygon3> Intersect(LineSegment3 line, LineSegment3.LineMode mode, bool onPointIntersects, bool onEdgeIntersects)
        {
            var linePlaneResult = Plane.Intersect(line, mode, onPointIntersects);
            if (linePlaneResult.LineIntersectsGeometry)
            {
                // The hit point is moved with the same 2D transform as Polygon2D, so both lie in
                // the XY plane before the containment test.
                var intersection2D = linePlaneResult.IntersectionPoint.Transform(Transform2D);
                var boundsIntersectionResult = Polygon2D.Contains2D(intersection2D, onEdgeIntersects);
                return new LinePlaneIntersectionResult<Polygon3>(linePlaneResult, this, boundsIntersectionResult);
            }

            return new LinePlaneIntersectionResult<Polygon3>(linePlaneResult, this, false);
        }

        [Pure]
        public bool Contains2D(Vector3 point, bool onEdgeIsInside)
        {
            if (onEdgeIsInside)
            {
                // A distance of zero, or one within AlmostEquals, counts as inside or on the
                // boundary, which is what onEdgeIsInside asks for.
                return (DistanceToArea2D(point)).AlmostEquals(0);
            }

            // For a strictly inside point, the boundary distance must also not be near zero, which
            // leaves out points on an edge.
            return (DistanceToArea2D(point)).AlmostEquals(0) &&
                  !(DistanceToBoundary2D(point)).AlmostEquals(0);
        }

        /// <summary>
        /// Returns the distance to the polygon area if the point is inside or in the area. Returns 0 if the point is on the boundary
        /// (even if the point is not in the area, but in the polygon's plane). Otherwise, a negative value is returned
        /// representing the (negated) distance to the boundary from outside the area. All distances are given in the
        /// XY plane (i.e. as if the geometry was 2D).
        /// </summary>
        [Pure]
        public double DistanceToArea2D(Vector3 point)
        {
            return NetTopologySuite.PolygonAreaPointDistance(this, point);
        }

        /// <summary>
        /// Returns the distance to the nearest point on the boundary of the polygon. Returns 0 if the point is on the
        /// boundary, even if it's not in the plane of the polygon (meaning not cojocatal with the infinite plane
        /// containing the polygon). All distances are given in the XY plane (i.e. as if the geometry was 2D).
        /// </summary>
        [Pure]
        public double DistanceToBoundary2D(Vector3 point)
        {
            return NetTopologySuite.PolygonBoundaryPointDistance(this, point);
        }

        [Pure]
        private bool Contains2DInternal(Vector3 p, bool onEdgeIsInside)
        {
            // A ray-casting test that counts crossings of a horizontal ray toward +X. An odd count
            // means the point is inside.
            int intersections = 0;
            bool hadNodeAbove = false;

            // Any node exactly at the point gives the edge answer at once. The pass also records
            // whether any node lies below the point's Y in comparer order, which later decides how
            // a vertex on the ray is counted.
            foreach (var n in Nodes)
            {
                switch (ContainsPointValueComparer.Compare(n.Y, p.Y))
                {
                    case 0:
                        if (ContainsPointValueComparer.Compare(n.X, p.X) == 0)
                        {
                            return onEdgeIsInside;
                        }

                        break;

                    case -1:
                        hadNodeAbove = true;
                        break;

                    case 1:
                        break;

                    default:
                        throw new InvalidOperationException();
                }
            }

            for (var i = 0; i < Nodes.Length; i++)
            {
                // Points on an edge are settled before counting, so the crossing arithmetic never
                // has to handle them.
                if (Edge(i).IsPointOnLine(p, LineSegment3.LineMode.Segment))
                {
                    return onEdgeIsInside;
                }
            }

            for (var i = 0; i < Nodes.Length; i++)
            {
                var n1 = Nodes[i];
                var n2 = Nodes.CircularItem(i + 1);
                var n1Comparison = ContainsPointValueComparer.Compare(n1.Y, p.Y);
                var n2Comparison = ContainsPointValueComparer.Compare(n2.Y, p.Y);

                // The edge strictly straddles the ray's Y, so it crosses the ray's line exactly
                // once.
                if (n1Comparison < 0 && n2Comparison > 0 || n1Comparison > 0 && n2Comparison < 0)
                {
                    var n1XvP = ContainsPointValueComparer.Compare(n1.X, p.X);
                    var n2XvP = ContainsPointValueComparer.Compare(n2.X, p.X);

                    if (n1XvP > 0 && n2XvP > 0)
                    {
                        intersections++;
                    }
                    else if (n1XvP < 0 && n2XvP < 0)
                    {
                    }
                    else
                    {
                        // The X where the edge reaches the point's Y, found by linear
                        // interpolation. The denominator cannot be zero here because n1 and n2 are
                        // on opposite sides.
                        var n1ToNh = n1.X + (p.Y - n1.Y) * (n2.X - n1.X) / (n2.Y - n1.Y);
                        var npXvNh = ContainsPointValueComparer.Compare(n1ToNh, p.X);

                        switch (npXvNh)
                        {
                            case -1:
                                break;

                            case 1:
                                intersections++;
                                break;

                            case 0:
                                return onEdgeIsInside;

                            default:
                                throw new InvalidOperationException();
                        }
                    }
                }
                else if (n1Comparison == 0)
                {
                    if (hadNodeAbove)
                    {
                        if (n2Comparison < 0 && ContainsPointValueComparer.Compare(n1.X, p.X) > 0)
                        {
                            intersections++;
                        }
                    }
                    else if (n2Comparison > 0 && ContainsPointValueComparer.Compare(n1.X, p.X) > 0)
                    {
                        intersections++;
                    }
                }
                else if (n2Comparison == 0)
                {
                    if (hadNodeAbove)
                    {
                        if (Nodes[i].Y < p.Y && ContainsPointValueComparer.Compare(n2.X, p.X) > 0)
                        {
                            intersections++;
                        }
                    }
                    else
                    {
                        if (Nodes[i].Y > p.Y && ContainsPointValueComparer.Compare(n2.X, p.X) > 0)
                        {
                            intersections++;
                        }
                    }
                }
            }

            // Parity decides inside or outside. For example, one crossing means inside and two
            // means outside.
            return intersections % 2 == 1;
        }

        /// <summary>
        /// Returns a copy of the polygon with any edges smaller than the specified tolerance removed. The new polygon is
        /// created even if no tiny edges are found. The values of the original polygon's nodes (if any) are preserved.
        /// </summary>
        public Polygon3 RemoveSmallEdges(double minimumEdgeLength)
        {
            var minimumEdgeLengthSquared = minimumEdgeLength * minimumEdgeLength;
            // Segment i of the closed line string runs from node i, so keeping the indices of long
            // segments keeps the node at the start of each long edge.
            var filteredIndices = ToLineString()
                                 .Segments
                                 .IndicesWhere(s => s.LengthSquared >= minimumEdgeLengthSquared)
                                 .ToList();

            var newNodes = Nodes.TakeIndices(filteredIndices);
            var newValues = Values.TakeIndices(filteredIndices);
            var newTextureCoordinates = TextureCoordinates.TakeIndices(filteredIndices);
            var newColors = Colors.TakeIndices(filteredIndices);
            // Squared lengths are compared so no square root is needed. The result is not
            // re-validated, so it may have fewer than three nodes.
            return new Polygon3(newNodes, newValues, newTextureCoordinates, newColors, false);
        }

        public override string ToString()
        {
            return $"n^ = {UnitNormal}, N = {Nodes.Length}, A = {Area.ToNumericString()}";
        }

        public LineString3 ToLineString()
        {
            return new LineString3(Nodes, true);
        }

        public LineString3 ToLineString(string materialId)
        {
            return new LineString3(Nodes, materialId, true);
        }

        /// <summary>
        /// Returns a rectangle in the XY plane plane with the specified dimensions. Length is aligned with the X-axis and width is
        /// aligned with the Y-axis.
        /// </summary>
        public static Polygon3 CreateRectangle(double length, double width)
        {
            return new Polygon3(new Vector3(0, 0, 0), new Vector3(length, 0, 0), new Vector3(length, width, 0), new Vector3(0, width, 0));
        }

        /// <summary>
        /// Returns a rectangle in the XY plane plane with the specified dimensions, starting at the specified origin corner.
        /// Length is aligned with the X-axis and width is aligned with the Y-axis.
        /// </summary>
        public static Polygon3 CreateRectangle(Vector3 origin, double length, double width)
        {
            return new Polygon3(new Vector3(origin.X, origin.Y, origin.Z), new Vector3(origin.X + length, origin.Y, origin.Z), new Vector3(origin.X + length, origin.Y + width, origin.Z), new Vector3(origin.X, origin.Y + width, origin.Z));
        }

        /// <summary>
        /// Creates a rectangle aligned with the global XY plane, centered at the specified point and with the specified
        /// outer dimensions (length and width). Note that the specified arguments will be the actual outer dimensions of
        /// the rectangle and are not half-lengths. <see cref="Polygon3.CreateRectangle(Vector3, Vector3, Vector3)"/>
        /// allows you to specify the center as well as the other vectors with lengths as half-lengths.
        /// </summary>
        public static Polygon3 CreateRectangle(double length, double width, Vector3 center)
        {
            // The given sizes are full lengths, so they are halved here to get corner offsets from
            // the center. A 4 by 2 rectangle at the origin runs from (-2,-1) to (2,1).
            length /= 2.0;
            width /= 2.0;
            return new Polygon3(new Vector3(center.X - length, center.Y - width, center.Z), new Vector3(center.X + length, center.Y - width, center.Z), new Vector3(center.X + length, center.Y + width, center.Z), new Vector3(center.X - length, center.Y + width, center.Z));
        }

        /// <summary>
        /// Creates a rectangle centered at the specified point with the orientation provided.
        /// Note that the specified arguments will be the actual outer dimensions of
        /// the rectangle and are not half-lengths. <see cref="Polygon3.CreateRectangle(Vector3, Vector3, Vector3)"/>
        /// allows you to specify the center as well as the other vectors with lengths as half-lengths.
        /// </summary>
        public static Polygon3 CreateRectangle(double length, double width, Vector3 center, Vector3 normal)
        {
            // The rectangle is built in XY around the center, then rotated about that center so
            // its +Z normal aligns with the given normal.
            var transform = Transform3.Identity.TranslateToOrigin(center).RotateAlign(Vector3.UnitZ, normal).Translate(center);
            return CreateRectangle(length, width, center).Transform(transform);
        }

        /// <summary>
        /// Creates a rectangle centered at the specified point with the provided normal
        /// and orientation to orient length and width in the 3D space.
        /// Note that the specified arguments will be the actual outer dimensions of
        /// the rectangle and are not half-lengths. <see cref="Polygon3.CreateRectangle(Vector3, Vector3, Vector3)"/>
        /// allows you to specify the center as well as the other vectors with lengths as half-lengths.
        /// </summary>
        public static Polygon3 CreateRectangle(double length, double width, Vector3 center, Vector3 normal, Vector3 orientation)
        {
            var lengthAxis = orientation.WithMagnitude(length / 2);
            // The width axis is normal × orientation, so it is perpendicular to both. The
            // rectangle lies in the plane of the orientation and this axis.
            var widthAxis = Vector3.CrossProduct(normal, orientation).WithMagnitude(width / 2);
            return CreateRectangle(center, lengthAxis, widthAxis);
        }

        /// <summary>
        /// Create a rectangle by specifying its center and two half-lengths of the two semi-axis. This is a more performant way of
        /// creating a rectangle if the orientation is known because it doesn't calculate the half-lengths of the rectangle.
        /// </summary>
        public static Polygon3 CreateRectangle(Vector3 center, Vector3 semiAxisA, Vector3 semiAxisB)
        {
            var p1 = center - semiAxisA - semiAxisB;
            var p2 = center + semiAxisA - semiAxisB;
            var p3 = center + semiAxisA + semiAxisB;
            var p4 = center - semiAxisA + semiAxisB;
            // The corners go -A-B, +A-B, +A+B, -A+B, which is counter-clockwise about A×B.
            return new Polygon3(p1, p2, p3, p4);
        }

        /// <summary>
        /// Creates a circle with the provided center and radius, using 24 total sides.
        /// </summary>
        /// <returns>Ellipse.</returns>
        public static Polygon3 CreateCircle(Vector3 center, double radius)
        {
            return CreateCircle(center, radius, 24, 0);
        }

        /// <summary>
        /// Creates a circle with the provided center and radius, using the provided number of sides.
        /// You can provide the desired offset for the arc center (starting point).
        /// </summary>
        /// <returns>Ellipse.</returns>
        public static Polygon3 CreateCircle(Vector3 center, double radius, int segmentCount, double startingAngleDegrees)
        {
            return CreateEllipse(center, radius, radius, segmentCount, startingAngleDegrees);
        }

        /// <summary>
        /// Creates an ellipse with the provided center and sizes, using 24 total sides.
        /// Note that the sizes of the ellipse will depend on its orientation.
        /// </summary>
        /// <returns>Ellipse.</returns>
        public static Polygon3 CreateEllipse(Vector3 center, Vector2 size)
        {
            return CreateEllipse(center, size.X / 2, size.Y / 2);
        }

        /// <summary>
        /// Creates an ellipse with the provided center and sizes, using 24 total sides.
        /// Note that the sizes of the ellipse will depend on its orientation.
        /// </summary>
        /// <returns>Ellipse.</returns>
        public static Polygon3 CreateEllipse(Vector3 center, double radiusX, double radiusY)
        {
            return CreateEllipse(center, radiusX, radiusY, 24, 0);
        }

        /// <summary>
        /// Creates an ellipse with the provided center and sizes, using the specified total number of points, rotated by the provided
        /// angle.
        /// Note that the sizes of the ellipse will depend on its orientation.
        /// The orientation of the ellipse will depend on its start angle.
        /// </summary>
        /// <returns>Ellipse.</returns>
        public static Polygon3 CreateEllipse(Vector3 center, Vector2 size, int segmentCount, double startingAngleDegrees)
        {
            return CreateEllipse(center, size.X / 2, size.Y / 2, segmentCount, startingAngleDegrees);
        }

        /// <summary>
        /// Creates an ellipse with the provided center and sizes, using the specified total number of points, rotated by the provided
        /// angle.
        /// Note that the sizes of the ellipse will depend on its orientation.
        /// The orientation of the ellipse will depend on its start angle.
        /// </summary>
        /// <returns>An Ellipse</returns>
        public static Polygon3 CreateEllipse(Vector3 center, double radiusX, double radiusY, int segmentCount, double startingAngleDegrees)
        {
            return CreateEllipse(center, new Vector3(radiusX, 0, 0), new Vector3(0, radiusY, 0), segmentCount, startingAngleDegrees);
        }

        /// <summary>
        /// Creates an ellipse with the given the two semi-axis, using 24 total sides.
        /// Note that the half-lengths will depend on its orientation.
        /// </summary>
        /// <returns>An Ellipse</returns>
        public static Polygon3 CreateEllipse(Vector3 center, Vector3 semiAxisA, Vector3 semiAxisB)
        {
            return CreateEllipse(center, semiAxisA, semiAxisB, 24, 0);
        }

        /// <summary>
        /// Creates an ellipse with the provided center and the two semi-axis, using the specified total number of points, rotated by the provided
        /// angle. Note that the half-lengths which you provide and which are used to calculate the area of the ellipse will depend on its orientation.
        /// The orientation of the ellipse will depend on its start angle.
        /// </summary>
        /// <returns>An Ellipse</returns>
        public static Polygon3 CreateEllipse(Vector3 center, Vector3 semiAxisA, Vector3 semiAxisB, int segmentCount, double startingAngleDegrees)
        {
            var points = new List<Vector3>(segmentCount);
            for (var i = 0; i < segmentCount; ++i)
            {
                // The angles are evenly spaced from the start angle. With 24 segments each step is
                // 15°, and i never reaches segmentCount, so the start point is not repeated.
                var angleRadians = ValrefenUnitConversion.ToRadians(startingAngleDegrees + 360.0 * i / segmentCount);
                // A parametric ellipse: at angle 0 the point is center+A, and at 90° it is
                // center+B.
                var point = center + semiAxisA * Math.Cos(angleRadians) + semiAxisB * Math.Sin(angleRadians);
                points.Add(point);
            }

            // This goes through validation, so points that match to single precision, such as from
            // a zero radius, fall back to one.
            return new Polygon3(points);
        }

        public static Polygon3 CreateArrow(LineSegment3 line)
        {
            // The head is line/φ long and head/φ wide. For a line of length φ² ≈ 2.618, the head
            // is φ ≈ 1.618 long and 1 wide, and the shaft is 0.809 wide.
            var headLength = line.Length / GoldenRatio;
            var headWidth = headLength / GoldenRatio;
            var shaftWidth = headLength / 2;
            // The call passes headWidth where the overload expects headLength, and headLength
            // where it expects headWidth.
            return CreateArrow(line, headWidth, headLength, shaftWidth);
        }

        public static Polygon3 CreateArrow(Vector3 tailPosition, Vector3 headPosition)
        {
            return CreateArrow(new LineSegment3(tailPosition, headPosition));
        }

        public static Polygon3 CreateArrow(Vector3 tailPosition, Vector3 headPosition, double headLength, double headWidth, double shaftWidth)
        {
            return CreateArrow(new LineSegment3(tailPosition, headPosition), headLength, headWidth, shaftWidth);
        }

        /// <remarks>
        /// This method would usually be declared to accept a direction unit vector and length instead of a
        /// <see cref="LineSegment3"/>, however it doesn't quite make sense to create multiple different directions
        /// and lengths as allowable inputs when we just want to create a single line.
        /// </remarks>
        public static Polygon3 CreateArrow(LineSegment3 line, double headLength, double headWidth, double shaftWidth)
        {
            var localArrow = CreateArrow(line.Length, headLength, headWidth, shaftWidth);
            // The local arrow points along +X from the origin. It is rotated onto the line
            // direction and then moved to the tail.
            var transform = Transform3.CreateRotation(Vector3.UnitX, line.DirectionUnit).Translate(line.P1);
            return localArrow.Transform(transform);
        }

        /// <summary>
        /// Gets the polygon of a local arrow.
        /// </summary>
        private static Polygon3 CreateArrow(double totalLength, double headLength, double headWidth, double shaftWidth)
        {
            const double zcoord = 0;

            // Seven outline nodes: the shaft's lower edge, the lower barb, the tip at
            // (totalLength,0), the upper barb, and the shaft's upper edge, going counter-clockwise
            // in XY.
            var poly = new Polygon3(
                new Vector3(0, -shaftWidth / 2, zcoord),
                new Vector3(totalLength - headLength, -shaftWidth / 2, zcoord),
                new Vector3(totalLength - headLength, -headWidth / 2, zcoord),
                new Vector3(totalLength, 0, zcoord),
                new Vector3(totalLength - headLength, +headWidth / 2, zcoord),
                new Vector3(totalLength - headLength, +shaftWidth / 2, zcoord),
                new Vector3(0, +shaftWidth / 2, zcoord)
            );

            return poly;
        }

        /// <summary>
        /// Encodes the available information about the arrow as though the specified width were to represent the arrow's total
        /// length, however that length does not decrement from the original point but instead acts as a standoff value by both
        /// increasing the original point's location and the arrow's total length. The length of drawn arrow in addition to the
        /// standoff value will act like the body of the arrow in the drawing.
        /// </summary>
        public static Polygon3 CreateArrow(Vector3 point, Vector3 direction, double width)
        {
            var zero = width / 2;
            // The segment runs from half the width behind the point up to the point, so the
            // arrow's tip sits on the point.
            var ls = new LineSegment3(point - direction.Unit() * zero, point);
            // A shaft width of zero makes the two shaft nodes on each side fall onto the axis.
            return CreateArrow(ls, ls.Length, ls.Length * 2, 0);
        }

        #region Override and IEquatable implementation

        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other))
            {
                return true;
            }

            if (other is null)
            {
                return false;
            }

            if (GetType() != other.GetType())
            {
                return false;
            }

            return Equals((Polygon3)other);
        }

        public bool Equals(Polygon3 other)
        {
            if (other is null)
            {
                return false;
            }

            // Only the four data arrays are compared. Cached derived values do not affect
            // equality.
            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(_Nodes, other._Nodes))
            {
                return false;
            }

            if (!comparer.Equals(_Values, other._Values))
            {
                return false;
            }

            if (!comparer.Equals(_TextureCoordinates, other._TextureCoordinates))
            {
                return false;
            }

            if (!comparer.Equals(_Colors, other._Colors))
            {
                return false;
            }

            return true;
        }

        private int? _hashCodeCache;

        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
            {
                return _hashCodeCache.Value;
            }

            // The cached hash does not depend on the polygon's contents.
            var hashCode = HashCodeCreator.Create();
            _hashCodeCache = hashCode;
            return _hashCodeCache.Value;
        }
        #endregion
    }
}
