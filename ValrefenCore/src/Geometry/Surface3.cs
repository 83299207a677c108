/*
 * Models a planar surface as an immutable array of polygons, an optional id and an optional
 * material id. Derived values (area, bounding box, the surface turned onto the XY plane, the
 * NetTopologySuite polygon and line string, and the hash) are computed on first use and kept in
 * nullable fields. WithId and WithMaterialId copy the object and keep those caches.
 * Geometry-changing methods build a new Surface3 from changed polygons, which starts with empty
 * caches, and then reapply the id. A line is intersected by first meeting the boundary's plane,
 * then testing the hit point against the surface in 2D.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// A planar surface: Polygons[0] is the outer boundary and every later polygon is an opening.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class Surface3 : IEquatable<Surface3>, ISurfaceGeometry, IAxisAlignedBoundingBox3, ITriangulatable, IPlanar3, NetTopologySuiteUtilities.INtsPolygon, NetTopologySuiteUtilities.INtsMultiLineString
    {
        #region Fields

        [DataMember(Name = "Id")]
        private string _Id;

        /// <summary>
        /// Members check IsDefaultOrEmpty or IsDefault, so an uninitialised (default) array reads
        /// as an empty surface, not as an exception.
        /// </summary>
        [DataMember(Name = "Polygons")]
        private ImmutableArray<Polygon3> _Polygons;

        [DataMember(Name = "MaterialId")]
        private string _MaterialId;

        // lazily evaluated fields
        private double? _Area = null;
        private AxisAlignedBoundingBox3 _BoundingBox = null;
        private Surface3 _Surface2D = null;
        private global::NetTopologySuite.Geometries.Polygon _Polygon = null;
        private global::NetTopologySuite.Geometries.MultiLineString _MultiLineString = null;
        private int? _hashCodeCache = null;

        #endregion

        #region Constructors

        /// <summary>
        /// Has no polygons, so IsEmpty is true, Area is 0, Boundary is null and Plane is the empty
        /// plane.
        /// </summary>
        public Surface3()
            : this(Enumerable.Empty<Polygon3>(), null)
        {
        }

        /// <summary>
        /// The nodes become the boundary, with no openings and no material id.
        /// </summary>
        public Surface3(params Vector3[] nodes)
            : this(new Polygon3(nodes))
        {
        }

        public Surface3(Polygon3 boundary)
            : this(boundary, (string)null)
        {
        }

        public Surface3(Polygon3 boundary, string materialId)
            : this(new[] { boundary }, materialId)
        {
        }

        public Surface3(Polygon3 boundary, IEnumerable<Polygon3> openings)
            : this(boundary, openings, null)
        {
        }

        /// <summary>
        /// Null openings count as none; the boundary is prepended so it always sits at index 0.
        /// </summary>
        public Surface3(Polygon3 boundary, IEnumerable<Polygon3> openings, string materialId)
            : this(openings.EmptyIfNullValrefen().Prepend(boundary), materialId)
        {
        }

        /// <summary>
        /// The first polygon is the boundary, the rest are openings.
        /// </summary>
        public Surface3(IEnumerable<Polygon3> polygons)
            : this(polygons, null)
        {
        }

        /// <summary>
        /// A null sequence gives an empty surface. ToImmutableArray copies the polygons, so later
        /// changes to the source sequence do not reach this surface. The id is set only through
        /// WithId.
        /// </summary>
        public Surface3(IEnumerable<Polygon3> polygons, string materialId)
        {
            _Polygons = polygons.EmptyIfNullValrefen().ToImmutableArray();
            _MaterialId = materialId;
        }

        #endregion

        #region Properties

        private Surface3 ShallowCopyWith(Action<Surface3> action)
        {
            // Only the id or material changes through this path, so the cached geometry carries
            // over to the copy; the cached hash covers both and is cleared.
            var copy = (Surface3)MemberwiseClone();
            copy._hashCodeCache = null;
            action(copy);
            return copy;
        }

        public string Id => _Id;

        /// <summary>
        /// Goes through ShallowCopyWith, so cached area, bounding box and 2D geometry are reused by
        /// the copy.
        /// </summary>
        public Surface3 WithId(string value) => ShallowCopyWith(copy => copy._Id = value);

        ISurfaceGeometry ISurfaceGeometry.WithId(string id) => WithId(id);

        public string MaterialId => _MaterialId;

        public Surface3 WithMaterialId(string value) => ShallowCopyWith(copy => copy._MaterialId = value);

        public ImmutableArray<Polygon3> Polygons => _Polygons;

        /// <summary>
        /// Transform2D, Contains2D and RemoveInvalidOpenings read Boundary without a null check, so
        /// they need a non-empty surface.
        /// </summary>
        public Polygon3 Boundary => _Polygons.IsDefaultOrEmpty ? null : _Polygons[0];

        public IEnumerable<Polygon3> Openings => _Polygons.IsDefaultOrEmpty ? Enumerable.Empty<Polygon3>() : _Polygons.Skip(1);

        IEnumerable<Surface3> ISurfaceGeometry.Surfaces
        {
            get { yield return this; }
        }

        public SurfaceGeometryType Type => SurfaceGeometryType.Surface3;

        public bool IsEmpty => _Polygons.IsDefaultOrEmpty;

        /// <summary>
        /// The boundary area less the opening areas, e.g. 100 with openings of 10 and 5 gives 85.
        /// </summary>
        public double Area => _Area ??= IsEmpty ? 0 : Boundary.Area - Openings.Sum(o => o.Area);

        /// <summary>
        /// Built from the nodes of every polygon, openings included.
        /// </summary>
        public AxisAlignedBoundingBox3 BoundingBox => _BoundingBox ??= new AxisAlignedBoundingBox3(Nodes());

        public Plane3 Plane => IsEmpty ? new Plane3() : Boundary.Plane;

        /// <summary>
        /// The boundary's rotation onto the XY plane, which all polygons of the surface share.
        /// </summary>
        public Transform3 Transform2D => Boundary.Transform2D;

        /// <summary>
        /// The whole surface, openings included, is moved by the boundary's 2D transform; Intersect
        /// tests hit points against this cached copy.
        /// </summary>
        public Surface3 Surface2D => _Surface2D ??= Transform(Transform2D);

        /// <summary>
        /// Both NetTopologySuite forms are built once and reused by later containment and distance
        /// queries.
        /// </summary>
        global::NetTopologySuite.Geometries.Polygon NetTopologySuiteUtilities.INtsPolygon.Polygon =>
            _Polygon ??= NetTopologySuite.CreateNtsPolygonFromValrefenSurface(this);

        global::NetTopologySuite.Geometries.MultiLineString NetTopologySuiteUtilities.INtsMultiLineString.MultiLineString =>
            _MultiLineString ??= NetTopologySuite.CreateNtsMultiLineStringFromValrefenSurface(this);

        #endregion

        #region Methods

        /// <summary>
        /// A default array gives 0; otherwise the node counts of all polygons are added up.
        /// </summary>
        public int NodeCount() => _Polygons.IsDefault ? 0 : _Polygons.Sum(p => p.Nodes.Length);

        public IEnumerable<Vector3> Nodes() => _Polygons.EmptyIfNullValrefen().SelectMany(p => p.Nodes);

        /// <summary>
        /// The new surface has empty caches; the material id is passed on and the id is reapplied
        /// afterwards.
        /// </summary>
        public Surface3 Transform(Transform3 transformation) =>
            new Surface3(_Polygons.Select(p => p.Transform(transformation)), _MaterialId).WithId(_Id);

        ISurfaceGeometry ISurfaceGeometry.Transform(Transform3 transformation) => Transform(transformation);

        public Surface3 Reverse() => new Surface3(_Polygons.Select(p => p.Reverse()), _MaterialId).WithId(_Id);

        /// <summary>
        /// Only openings are filtered; the boundary is kept even if it fails IsValid.
        /// </summary>
        public Surface3 RemoveInvalidOpenings() =>
            new Surface3(Openings.Where(o => o.IsValid()).Prepend(Boundary), _MaterialId).WithId(_Id);

        public Surface3 WithPolygonNodeValues(double value) =>
            new Surface3(_Polygons.Select(p => p.WithValues(value)), _MaterialId).WithId(_Id);

        /// <summary>
        /// The values run through the polygons in order, each taking as many as it has nodes.
        /// </summary>
        public Surface3 WithPolygonNodeValues(IEnumerable<double> values)
        {
            // Example: polygons of 4 and 3 nodes with 8 values; the first takes values 0 to 3, the
            // second 4 to 6, and value 7 is ignored.
            var list = values.ToList();
            int skipped = 0;
            var polygons = new List<Polygon3>();
            foreach (var polygon in _Polygons)
            {
                polygons.Add(polygon.WithValues(list.Skip(skipped).Take(polygon.Nodes.Length)));
                skipped += polygon.Nodes.Length;
            }
            return new Surface3(polygons, _MaterialId).WithId(_Id);
        }

        public Surface3 WithPolygonNodeColors(Color4 color) =>
            new Surface3(_Polygons.Select(p => p.WithColors(color)), _MaterialId).WithId(_Id);

        public Surface3 WithPolygonNodeColors(IEnumerable<Color4> colors)
        {
            var list = colors.ToList();
            int skipped = 0;
            var polygons = new List<Polygon3>();
            foreach (var polygon in _Polygons)
            {
                polygons.Add(polygon.WithColors(list.Skip(skipped).Take(polygon.Nodes.Length)));
                skipped += polygon.Nodes.Length;
            }
            return new Surface3(polygons, _MaterialId).WithId(_Id);
        }

        /// <summary>
        /// Whether the point lies on the surface, judged in XY. Without evaluateOpenings only the
        /// boundary counts.
        /// </summary>
        public bool Contains2D(Vector3 point, bool onEdgeIsInside, bool evaluateOpenings)
        {
            // Without openings the test goes straight to the boundary polygon, so points inside an
            // opening still count as contained.
            if (!evaluateOpenings)
                return Boundary.Contains2D(point, onEdgeIsInside);
            // A zero distance to the surface area holds both inside and on an edge, so this alone
            // includes edges.
            bool inArea = NetTopologySuite.SurfaceAreaPointDistance(this, point).AlmostEquals(0);
            if (onEdgeIsInside)
                return inArea;
            // A point on an edge is at zero distance from the boundary lines, so requiring a
            // non-zero distance leaves edges out.
            return inArea && !NetTopologySuite.SurfaceBoundaryPointDistance(this, point).AlmostEquals(0);
        }

        public LinePlaneIntersectionResult<Surface3> Intersect(LineSegment3 line, LineSegment3.LineMode mode, bool onPointIntersects, bool onEdgeIntersects, bool evaluateOpenings)
        {
            // The mode and onPointIntersects decide only where along the line the plane hit
            // counts; the edge and opening rules are applied afterwards.
            var linePlaneResult = Plane.Intersect(line, mode, onPointIntersects);
            if (linePlaneResult.LineIntersectsGeometry)
            {
                // The hit point is moved with the same 2D transform as Surface2D, so both lie in
                // the XY plane before the containment test.
                var intersection2D = linePlaneResult.IntersectionPoint.Transform(Transform2D);
                // onEdgeIntersects is passed as onEdgeIsInside, so it decides whether a hit on a
                // polygon edge counts.
                return new LinePlaneIntersectionResult<Surface3>(linePlaneResult, this, Surface2D.Contains2D(intersection2D, onEdgeIntersects, evaluateOpenings));
            }
            // The line is parallel to the plane or meets it outside the allowed range, so the
            // result keeps the plane data but reports no hit.
            return new LinePlaneIntersectionResult<Surface3>(linePlaneResult, this, false);
        }

        /// <summary>
        /// A surface always triangulates into exactly one mesh.
        /// </summary>
        public IEnumerable<TriangleMesh3> Triangulate()
        {
            yield return Triangulator.Triangulate(this, null);
        }

        /// <summary>
        /// The material id becomes the id of every line string; the overload below takes the id
        /// from the caller.
        /// </summary>
        public IEnumerable<LineString3> ToLineStrings() => _Polygons.Select(p => p.ToLineString(_MaterialId));

        public IEnumerable<LineString3> ToLineStrings(string id) => _Polygons.Select(p => p.ToLineString(id));

        #endregion

        #region Static methods

        /// <summary>
        /// Projects the surfaces onto the XY plane and merges them into one region. Vertical
        /// surfaces and surfaces without area are left out.
        /// </summary>
        public static Region3 Flatten(IEnumerable<Surface3> surfaces)
        {
            // Scaling Z by 0 drops every node onto the XY plane.
            var projection = Transform3.CreateScaling(new Vector3(1, 1, 0));
            // Surfaces whose normal has almost no Z part stand vertical and would collapse to a
            // line. The area test after projection removes surfaces that still have no area.
            var flattened = surfaces
                .Where(s => !s.IsEmpty && !s.Boundary.UnitNormal.Z.AlmostEquals(0))
                .Select(s => s.Transform(projection))
                .Where(s => s.Area > 0 && !s.Area.AlmostEquals(0));
            // A zero buffer merges overlapping parts into one valid region.
            return NetTopologySuite.BufferRegion(new Region3(flattened), 0.0);
        }

        /// <summary>
        /// The polygon with the largest area becomes the boundary and the others openings.
        /// </summary>
        public static Surface3 CreateSurfaceFromPolygonsSetLargestPolygonToBoundary(IEnumerable<Polygon3> polygons)
        {
            var list = polygons.ToList();
            // On a tie MaxBy keeps the first largest polygon. ReferenceEquals removes only that
            // instance, so an equal but separate polygon stays as an opening.
            var boundary = list.MaxBy(p => p.Area);
            return new Surface3(boundary, list.Where(p => !ReferenceEquals(p, boundary)));
        }

        #endregion

        #region IEquatable implementation

        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other))
                return true;

            // Exact type equality is required, so an instance of a derived type is never equal to
            // a plain Surface3.
            if (other == null || GetType() != other.GetType())
                return false;

            return Equals((Surface3)other);
        }

        public bool Equals(Surface3 other)
        {
            if (other == null)
                return false;

            // Id, polygons and material id are compared in that order, and the method returns at
            // the first difference.
            var comparer = new MemberwiseSingleObjectComparer();

            if (comparer.Equals(_Id, other._Id) == false)
                return false;

            if (comparer.Equals(_Polygons, other._Polygons) == false)
                return false;

            if (comparer.Equals(_MaterialId, other._MaterialId) == false)
                return false;

            return true;
        }

        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;

            // Openings do not enter the hash, so surfaces that differ only in openings share a
            // hash, while Equals still tells them apart.
            _hashCodeCache = HashCodeCreator.Create(
                _Id?.GetHashCode() ?? 0,
                _MaterialId?.GetHashCode() ?? 0,
                _Polygons.IsDefaultOrEmpty ? 0 : _Polygons[0].GetHashCode()
            );

            return _hashCodeCache.Value;
        }

        #endregion
    }
}
