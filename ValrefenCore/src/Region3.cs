using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Collections.Immutable;
using System.ComponentModel;

namespace Valrefen.Core
{
	/// <summary>
	/// Represents a list of 3D surfaces.
	/// </summary>
	[DataContract(Namespace = "")]
	[ImmutableObject(true)]
	public class Region3 : IEquatable<Region3>, ISurfaceGeometry, IAxisAlignedBoundingBox3, ITriangulatable, IPlanar3, NetTopologySuiteUtilities.INtsMultiPolygon, NetTopologySuiteUtilities.INtsMultiLineString
	{
		#region Enums

		/// <summary>
		/// Defines how data (surfaces) should be validated.
		/// </summary>
		public enum ValidationMode
		{
			/// <summary>
			/// None: no validation will be performed on the surfaces. If they are not oriented
			/// anti-clockwise, any geometric operation involving the produced instance will
			/// most likely result in undefined behavior.
			/// </summary>
			None,
			/// <summary>
			/// Surfaces with unit normal (= calculated from the orientation of the 3D polygon's nodes)
			/// that is not equal to or opposite of the argument unitNormal, are removed.
			/// </summary>
			RemoveSurfacesWithInvalidNormal,
			/// <summary>
			/// As RemoveSurfacesWithInvalidNormal, but also surfaces whose normals are opposite to the
			/// argument unitNormal are flipped to some orientation that is equal to unitNormal.
			/// </summary>
			RemoveSurfacesWithInvalidNormalAndFlipReversedSurfaces,
			/// <summary>
			/// As RemoveSurfacesWithInvalidNormal, but also surfaces whose normals are opposite to the
			/// argument unitNormal are accepted as is.
			/// </summary>
			RemoveSurfacesWithInvalidNormalAndAllowReversedSurfaces
		}

		#endregion

        #region Fields

        [DataMember(Name = "Id")]
        private string _Id;

        [DataMember(Name = "Surfaces")]
        private ImmutableArray<Surface3> _Surfaces;

        [DataMember(Name = "UnitNormal")]
        private Vector3 _UnitNormal;

        // lazily evaluated fields
        private double? _Area = null;
        private Plane3 _Plane = null;
        private AxisAlignedBoundingBox3 _BoundingBox = null;
        private Surface3 _LargestSurface = null;
        private Region3 _Boundaries = null;
        private Region3 _Openings = null;
        private Region3 _Region2D = null;
        private global::NetTopologySuite.Geometries.MultiPolygon _MultiPolygon = null;
        private global::NetTopologySuite.Geometries.MultiLineString _MultiLineString = null;
        private bool? _IsAxisAlignedBox2 = null;
        private int? _hashCodeCache = null;

        #endregion

		#region Constructors

		/// <summary>
		/// Creates an instance with no surfaces.
		/// </summary>
		public Region3() : this(null, null, null)
		{
		}

		/// <summary>
		/// Creates an instance from a single surface.
		/// </summary>
		/// <param name="surface"></param>
		public Region3(Surface3 surface)
			: this(null, surface)
		{
		}

		/// <summary>
		/// Creates an instance with the given surfaces.
		/// </summary>
		/// <param name="surfaces"></param>
		public Region3(IEnumerable<Surface3> surfaces)
			: this(surfaces, null)
		{
		}

		/// <summary>
		/// Creates an instance with the given surfaces and unit normal
		/// </summary>
		/// <param name="surfaces"></param>
		/// <param name="unitNormal"></param>
		public Region3(IEnumerable<Surface3> surfaces, Vector3 unitNormal)
			: this(surfaces, unitNormal, ValidationMode.None)
		{
		}

		/// <summary>
		/// Creates an instance with the given surfaces and unit normal. The collection of surfaces
		/// can then be validated so that only surfaces with a good normal direction are included.
		/// </summary>
		/// <param name="surfaces">the surfaces</param>
		/// <param name="unitNormal">the unit normal (feeds into the calcufalion of the <see cref="Validate(ValidationMode)"/>)</param>
		/// <param name="mode">determines if the surfaces are validated and which ones are removed and/or modified</param>
		public Region3(IEnumerable<Surface3> surfaces, Vector3 unitNormal, ValidationMode mode)
			: this(null, surfaces, unitNormal, mode)
		{
		}

		/// <summary>
		/// Creates an instance from a single surface.
		/// </summary>
		/// <param name="id"></param>
		/// <param name="surface"></param>
		public Region3(string id, Surface3 surface)
            : this(id, new Surface3[] { surface }, surface.Boundary.UnitNormal)
		{
		}

		/// <summary>
		/// Creates an instance with the given surfaces.
		/// </summary>
		/// <param name="id"></param>
		/// <param name="surfaces"></param>
		public Region3(string id, IEnumerable<Surface3> surfaces)
			: this(id, surfaces, null)
		{
		}

		/// <summary>
		/// Creates an instance with the given surfaces and unit normal.
		/// </summary>
		/// <param name="id"></param>
		/// <param name="surfaces"></param>
		/// <param name="unitNormal"></param>
		public Region3(string id, IEnumerable<Surface3> surfaces, Vector3 unitNormal)
			: this(id, surfaces, unitNormal, ValidationMode.None)
		{
		}

		/// <summary>
		/// Creates an instance with the given surfaces and unit normal. The collection of surfaces
		/// can then be validated so that only surfaces with a good normal direction are included.
		/// </summary>
		/// <param name="id"></param>
		/// <param name="surfaces">the surfaces</param>
		/// <param name="unitNormal">the unit normal (feeds into the calcufalion of the <see cref="Validate(ValidationMode)"/>)</param>
		/// <param name="mode">determines if the surfaces are validated and which ones are removed and/or modified</param>
		public Region3(string id, IEnumerable<Surface3> surfaces, Vector3 unitNormal, ValidationMode mode)
		{
			// The id is stored as given, null included; only the surfaces pass through validation,
			// and the normal is kept even if it is null.
			this._Id = id;
			// ValidateSurfaces may return a lazy iterator, so ToImmutableArray runs the filtering
			// once, here, and the region never holds a deferred sequence. A null surfaces argument
			// becomes an empty array rather than an error.
			this._Surfaces = ValidateSurfaces(surfaces.EmptyIfNullValrefen(), unitNormal, mode).ToImmutableArray();
			// A null normal is allowed here. UnitNormal then derives one on first read from the
			// largest surface.
			this._UnitNormal = unitNormal;
		}

		#endregion

		#region Private methods

		/// <summary>
		/// With mode None the input comes back unchanged and nothing is filtered. Every other
		/// value, including unknown enum values, goes through the iterator.
		/// </summary>
		private static IEnumerable<Surface3> ValidateSurfaces(IEnumerable<Surface3> surfaces, Vector3 unitNormal, ValidationMode mode)
		{
			switch (mode)
			{
				case ValidationMode.None:
                    return surfaces;
                case ValidationMode.RemoveSurfacesWithInvalidNormal:
				case ValidationMode.RemoveSurfacesWithInvalidNormalAndFlipReversedSurfaces:
				case ValidationMode.RemoveSurfacesWithInvalidNormalAndAllowReversedSurfaces:
				default:
					return ValidateSurfacesIterator(surfaces, unitNormal, mode);
			}
		}

		private static IEnumerable<Surface3> ValidateSurfacesIterator(IEnumerable<Surface3> surfaces, Vector3 unitNormal, ValidationMode mode)
		{
			// With a null normal there is nothing to compare against, so every surface passes
			// through the first branch below unchanged, whatever the mode.
			Vector3 unitNormalReversed = unitNormal == null ? null : -unitNormal;

			foreach (var s in surfaces)
			{
				// Normals are compared with the Vector3 equality operator. Whether a surface
				// counts as aligned, reversed or invalid therefore depends on how exactly that
				// operator matches nearly equal vectors.
				if (unitNormal == null ||
					s.Boundary.UnitNormal == unitNormal)
				{
					// no postprocessing needed
					yield return s;
				}
				else if (s.Boundary.UnitNormal == unitNormalReversed)
				{
					// A surface facing the opposite way is dropped, flipped or kept, depending on
					// the mode. Unknown mode values keep it as is.
					switch (mode)
					{
						case ValidationMode.RemoveSurfacesWithInvalidNormal:
							break;
						case ValidationMode.RemoveSurfacesWithInvalidNormalAndFlipReversedSurfaces:
							// The reversed surface is yielded in place of the original, so after
							// flipping every kept surface faces along unitNormal.
							yield return s.Reverse();
							break;
						case ValidationMode.RemoveSurfacesWithInvalidNormalAndAllowReversedSurfaces:
						default:
							yield return s;
							break;
					}
				}
				else
				{
					// do not include the surface unless no validation is requested
					switch (mode)
					{
						// This branch is reached for None only when the iterator is called
						// directly, because ValidateSurfaces returns None input before iterating.
						case ValidationMode.None:
							yield return s;
							break;
						default:
							break;
					}
				}
			}
		}

		#endregion

        #region Methods

        /// <summary>
        /// MemberwiseClone copies every field, the lazily cached ones included. The copy shares the
        /// surfaces array and normal, so cached geometry stays consistent with it. Only the action
        /// decides which field differs.
        /// </summary>
        private Region3 ShallowCopyWith(Action<Region3> action)
        {
            var copy = (Region3)MemberwiseClone();
            action(copy);
            return copy;
        }

		/// <summary>
		/// Returns an id or optional name for the surface. If null, no id is specified
		/// and empty string will be returned from methods that do provide a non-null
		/// return value nevertheless.
		/// </summary>
		public string Id
        {
            get { return _Id; }
        }

        public Region3 WithId(string value)
        {
            // Only the id changes, so the cached area, bounds, projections and NTS geometries
            // carry over to the copy without being recomputed.
            return ShallowCopyWith(copy => { copy._Id = value; copy._hashCodeCache = null; });
        }

		ISurfaceGeometry ISurfaceGeometry.WithId(string id)
		{
			return WithId(id);
		}

        public ImmutableArray<Surface3> Surfaces
        {
            get { return _Surfaces; }
        }

		IEnumerable<Surface3> ISurfaceGeometry.Surfaces
		{
			get { return Surfaces; }
		}

		/// <summary>
		/// Returns the unit normal of the surface. If not specified at the time of the creation of the instance,
		/// it is calulcated as the unit normal of the largest surface's boundary polygon if there are surfaces in
		/// the instance. If there are no surfaces, Vector3.Origin is returned.
		/// </summary>
        public Vector3 UnitNormal
        {
            get
            {
                // The computed normal is not written back into the serialized field, so
                // serialization and Equals see the normal exactly as it was given.
                return _UnitNormal ?? CalculateUnitNormal();
            }
        }

        private Vector3 CalculateUnitNormal()
        {
            // For an empty region the fallback is Vector3.Origin, which is not a unit vector;
            // callers that normalize or divide by it must handle that case.
            return Surfaces.Length > 0 ?
                LargestSurface.Boundary.UnitNormal :
                Vector3.Origin;
        }

		/// <summary>
		/// Returns the type name for this geometry type. Inheritating classes should redefine this
		/// method and return their own type.
		/// </summary>
		/// <returns></returns>
		public SurfaceGeometryType Type
		{
			get
			{
				return SurfaceGeometryType.Region3;
			}
		}

		/// <summary>
		/// True if the instance does not contain any surfaces, otherwise false.
		/// </summary>
		public bool IsEmpty
        {
            get
            {
                // IsDefaultOrEmpty also covers a default ImmutableArray. That happens when the
                // instance is built by DataContract deserialization, which does not run a
                // constructor, and _Surfaces is missing from the data.
                return Surfaces.IsDefaultOrEmpty;
            }
        }

		/// <summary>
		/// Gets another version of this instance where surfaces that do not comply with the given
		/// normal orientation, is removed.
		/// </summary>
		/// <returns></returns>
		public Region3 Validate(ValidationMode mode)
		{
			// Rebuilding through the constructor reapplies the mode against the current
			// UnitNormal. With a derived normal, that is the largest surface's normal, so surfaces
			// facing other ways get filtered or flipped relative to it.
			return new Region3(Id, Surfaces, UnitNormal, mode);
		}

        /// <summary>
        /// Gets the sum of areas of all surfaces.
        /// </summary>
        public double Area
        {
            get
            {
                // Sums the area of each surface. Surfaces that overlap are counted twice, because
                // no merge happens here.
                return _Area ?? (_Area = Surfaces.Sum(x => x.Area)).Value;
            }
        }

		/// <summary>
		/// Gets the first boundary's plane. If IsEmpty is true, the default plane is returned. Please note that if
		/// the surfaces in the region do not lie completely in one plane, not all boundary coordinates will lie
		/// in the returned plane. Also, the unit normal of the plane will not necessarily match with the unit normals
		/// of all of the surfaces, not even the first one.
		/// </summary>
		public Plane3 Plane
		{
			// The plane takes the region's normal but the first node of the first surface. For a
			// non-planar region this point need not lie on the largest surface that the normal
			// came from.
			get { return _Plane ?? (_Plane = IsEmpty ? new Plane3() : new Plane3(UnitNormal, Surfaces.First().Boundary.Nodes.First())); }
		}

		/// <summary>
		/// Returns an axis-aligned bounding box for this instance. If the instance is empty,
		/// an AABB with Min and Max == Origin is returned.
		/// </summary>
		public AxisAlignedBoundingBox3 BoundingBox
        {
            get
            {
                // The box is built from all surfaces. Once cached, it is reused by Contains2D's
                // axis-aligned shortcut.
                return _BoundingBox ?? (_BoundingBox = new AxisAlignedBoundingBox3(Surfaces));
            }
        }

        /// <summary>
        /// Gets the surface having the largest area.
        /// </summary>
        public Surface3 LargestSurface
        {
            get
            {
                // Uses the boundary area alone, ignoring openings. A surface with a large boundary
                // and large holes can still be picked as largest. This surface drives both the
                // derived normal and Transform2D.
                return _LargestSurface ?? (_LargestSurface = Surfaces.MaxBy(x => x.Boundary.Area));
            }
        }
        /// <summary>
        /// Gets the planar region formed by the boundaries only.
        /// </summary>
        public Region3 Boundaries
        {
            get
            {
                // Each boundary becomes its own surface without openings, under the same normal.
                // Contains2D relies on this to test points while ignoring holes.
                return _Boundaries ?? (_Boundaries = new Region3(Surfaces.Select(s => new Surface3(s.Boundary)), UnitNormal));
            }
        }
        /// <summary>
        /// Gets the planar region formed by the openings only.
        /// </summary>
        public Region3 Openings
        {
            get
            {
                // Every opening becomes a standalone surface, so the result lists holes as filled
                // areas. Their node orientation is kept, so they may face against UnitNormal.
                return _Openings ?? (_Openings = new Region3(Surfaces.SelectMany(s => s.Openings).Select(p => new Surface3(p)), UnitNormal));
            }
        }
        /// <summary>
        /// Gets the 2D region evaluated by projecting the instance with <see cref="Surface3.Transform2D"/>.
        /// </summary>
        public Region3 Region2D
        {
            get
            {
                // The projected region is built without a normal, so its normal is derived from
                // its own largest surface. All surfaces use the largest surface's transform, which
                // keeps them in a shared 2D frame.
                return _Region2D ?? (_Region2D = new Region3(Surfaces.Select(x => x.Transform(Transform2D))));
            }
        }
        /// <summary>
        /// Gets a 4x4 transformation matrix that transforms this region to XY-space. The transformation is such that
        /// Someone calls Vector3.ToVector2 on all nodes of the transformed region it should give the correct
        /// positional result in XY space.
        /// </summary>
        public Transform3 Transform2D
        {
			// Reads LargestSurface, so it fails for an empty region, where there is no surface to
			// take the transform from.
			get { return LargestSurface.Transform2D; }
        }

		#region INtsMultiPolygon and INtsMultiLineString

		global::NetTopologySuite.Geometries.MultiPolygon NetTopologySuiteUtilities.INtsMultiPolygon.MultiPolygon
        {
            get { return MultiPolygon; }
        }
        private global::NetTopologySuite.Geometries.MultiPolygon MultiPolygon
        {
            get
            {
                // The NTS geometry is built once per instance and reused. Region3 is immutable, so
                // the cached geometry cannot go stale.
                return _MultiPolygon ?? (_MultiPolygon = NetTopologySuite.CreateNtsMultiPolygonFromValrefenRegion(this));
            }
        }

        global::NetTopologySuite.Geometries.MultiLineString NetTopologySuiteUtilities.INtsMultiLineString.MultiLineString
        {
            get { return MultiLineString; }
        }

        private global::NetTopologySuite.Geometries.MultiLineString MultiLineString
        {
            get
            {
                return _MultiLineString ?? (_MultiLineString = NetTopologySuite.CreateNtsMultiLineStringFromValrefenRegion(this));
            }
        }

		#endregion

        private bool IsAxisAlignedBox2d
        {
            get
            {
                // Cached because Contains2D checks it on every point query.
                return _IsAxisAlignedBox2 ?? (_IsAxisAlignedBox2 = CalculateIsAxisAlignedBox2()).Value;
            }
        }

        /// <summary>
        /// This is true only for a single surface with one polygon of exactly four nodes, lying
        /// flat in Z, whose area fills its bounding box. For example, a 4 x 2 rectangle has area 8
        /// = 4 * 2. A rotated square of the same area has a larger box, so it fails.
        /// </summary>
        public bool CalculateIsAxisAlignedBox2()
        {
            double ex, ey, ez;

            if (Surfaces.Length != 1)
                return false;

            if (Surfaces.First().Polygons.Length != 1)
                return false;

            if (Surfaces.First().Boundary.Nodes.Length != 4)
                return false;

            ez = BoundingBox.Extents.Z;
            ex = BoundingBox.Extents.X;
            ey = BoundingBox.Extents.Y;

            // A non-zero Z extent means the quad is not in the XY plane, and the 2D box test would
            // not apply.
            if (ez.AlmostEquals(0) == false)
                return false;

            // Comparing the area with the box area separates an axis-aligned rectangle from a
            // rotated or skewed quad.
            if (Area.AlmostEquals(ex * ey) == false)
                return false;

            return true;
        }

		/// <summary>
		/// If all internal calculations on this geometry are sucessful, returns true. Otherwise false.
		/// Tests if estimating the 2D geometry using the NetTopologySuite NTS library succeeds. The rationale is
		/// that if the 2D conversions succeed, evaluating other geometric conditions should be possible as well.
		/// If the 2D conversion fails (= Region2D returns null), the geometry as a whole should be considered
		/// geometrically bad and thus removed when imported.
		/// 
		/// Please note that "true" does not mean that the geometry is valid in the traditional sense. It means
		/// that the geometry's 2D representation (omitting the local Z coordinates) is valid.
		/// </summary>
		public bool IsValid()
        {
			// An empty region is reported invalid outright, so Region2D's geometry is never asked
			// about it.
			return Surfaces.Length > 0 && Region2D.MultiPolygon.IsValid;
        }

		/// <summary>
		/// True if the <see cref="Region2D"/> projection is simple.
		/// </summary>
		/// <returns></returns>
		public bool IsSimple()
		{
			return Surfaces.Length > 0 && Region2D.MultiPolygon.IsSimple;
		}

		/// <summary>
		/// True if this region has no area at all. This is true, for example, if the region's boundary polygon has two or less nodes.
		/// </summary>
		/// <returns></returns>
		public bool HasZeroArea()
        {
			// Zero area is decided by edge counts alone. A polygon with three or more collinear
			// nodes still counts as having area here.
			if (Surfaces.IsNullOrEmptyValrefen())
				return true;

			var polygonLikes = Surfaces.SelectMany(x => x.Polygons);

			if (polygonLikes.IsNullOrEmptyValrefen())
				return true;

            var edgeCollections = polygonLikes.Select(x => x.Edges);

			if (edgeCollections.IsNullOrEmptyValrefen())
				return true;

			// This is true only when every polygon has fewer than 3 edges. A single real triangle
			// anywhere in the region makes the result false.
			if (edgeCollections.All(x => x.Count() < 3))
				return true;
			else
				return false;
        }

        public Region3 RemoveInvalidOpenings()
        {
            // Surfaces whose boundary is invalid are dropped entirely. The rest keep only their
            // valid openings.
            var surfaces = Surfaces.Where(surface => surface.Boundary.IsValid()).Select(surface => surface.RemoveInvalidOpenings());
            return new Region3(Id, surfaces, UnitNormal);
        }

        public Region3 CleanSelfintersecting()
        {
            // The cleaning runs on the 2D projection, and the result is mapped back with the
            // inverse of this region's Transform2D, so it ends up in the original plane.
            return NetTopologySuite.CleanSelfIntersectingRegion(this.Region2D).WithId(Id).Transform(Transform2D.Inverse);
        }

		/// <summary>
		/// Returns a transformed clone of this shape.
		/// </summary>
		/// <param name="transformation">the transformation matrix</param>
		/// <returns></returns>
		public Region3 Transform(Transform3 transformation)
		{
			// The normal is transformed as a vector and then renormalized. A singular transform
			// yields the origin instead of throwing.
			return new Region3(
				Id,
				Surfaces.Select(x => x.Transform(transformation)),
				UnitNormal.Transform(transformation, fallBackToOriginIfTransformIsSingular: true).Unit()
			);
		}

		ISurfaceGeometry ISurfaceGeometry.Transform(Transform3 transformation)
		{
			return Transform_ISurfaceGeometry(transformation);
		}

		public ISurfaceGeometry Transform_ISurfaceGeometry(Transform3 transformation)
		{
			return Transform(transformation);
		}

		public Region3 Reverse()
        {
            // Both the surfaces and the stored normal are flipped, so the reversed region still
            // passes validation against its own normal.
            return new Region3(Id, Surfaces.Select(x => x.Reverse()), -UnitNormal);
		}

		/// <summary>
		/// Returns the centroid when projected back from the 2D transformation.
		/// </summary>
		/// <returns></returns>
		public Vector3 Centroid()
        {
            // The centroid is computed in 2D and lifted back with Z = 0 in local coordinates. For
            // a concave region it can lie outside the area.
            var centroid = Region2D.MultiPolygon.Centroid;
			var p = new Vector3(centroid.X, centroid.Y, 0);
            return Transform2D.Inverse.Transform(p);
		}

		/// <summary>
		/// Returns an interior point when projected back from the 2D transformation.
		/// </summary>
		/// <returns></returns>
		public Vector3 InteriorPoint()
        {
            var interiorPoint = Region2D.MultiPolygon.InteriorPoint;
			var p = new Vector3(interiorPoint.X, interiorPoint.Y, 0);
			return Transform2D.Inverse.Transform(p);
        }

        /// <summary>
        /// Returns the centroid of the 2D region projected back from the 2D space.
        /// If the centroid lies outside of the 2D region, the interior point of the region is returned.
        /// </summary>
        /// <returns></returns>
        public Vector3 CentroidOrInteriorPoint()
        {
            var g = Region2D.MultiPolygon;
            var centroid = g.Centroid;
            var centroidP = new Vector3(centroid.X, centroid.Y, 0);

            // The test is done in 2D space, where the centroid was computed. Points on an edge
            // count as inside, and holes count as outside.
            if (Region2D.Contains2D(centroidP, evaluateOpenings: true, onEdgeIsInside: true))
                return Transform2D.Inverse.Transform(centroidP);
            else
                return InteriorPoint();
        }

        /// <summary>
        /// Returns another clone of this instance with the node values of the constituents set according to the
        /// provided value. The values are not validated.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public Region3 WithPolygonNodeValues(double value)
        {
            return new Region3(Id, Surfaces.Select(surface => surface.WithPolygonNodeValues(value)), UnitNormal);
        }

		/// <summary>
		/// Returns another clone of this instance with the node values of the constituents set according to the
		/// provided values. The values are not validated. The first value defines the new value of the first
		/// node found in the region, and the sequence of values are then provided to further nodes in the order
		/// they are defined.
		/// </summary>
		/// <param name="values"></param>
		/// <returns></returns>
		public Region3 WithPolygonNodeValues(IEnumerable<double> values)
        {
            var surfaces = new List<Surface3>();
            var skippedCount = 0;

            foreach (var surface in Surfaces)
            {
                // Each surface takes the next NodeCount() values from the flat sequence. With
                // surfaces of 4 and 3 nodes, the first gets values 0 to 3 and the second gets 4 to
                // 6. The sequence is enumerated again for each surface, so it must be re-readable.
                surfaces.Add(surface.WithPolygonNodeValues(values.Skip(skippedCount).Take(surface.NodeCount())));
                // The offset advances by the node count even when fewer values were left, so later
                // surfaces just get shorter slices.
                skippedCount += surface.NodeCount();
            }

            return new Region3(Id, surfaces, UnitNormal);
        }

        /// <summary>
        /// Returns another clone of this instance with the node colors of the constituents set according to the
        /// provided color. The colors are not validated.
        /// </summary>
        /// <param name="color"></param>
        /// <returns></returns>
        public Region3 WithPolygonNodeColors(Color4 color)
        {
            return new Region3(Id, Surfaces.Select(surface => surface.WithPolygonNodeColors(color)), UnitNormal);
        }

        /// <summary>
        /// Returns another clone of this instance with the node colors of the constituents set according to the
        /// provided values. The colors are not validated. The first color defines the new color of the first
        /// node found in the region, and the sequence of colors are then provided to further nodes in the order
        /// they are defined.
        /// </summary>
        /// <param name="colors"></param>
        /// <returns></returns>
        public Region3 WithPolygonNodeColors(IEnumerable<Color4> colors)
        {
            var surfaces = new List<Surface3>();
            var skippedCount = 0;

            foreach (var surface in Surfaces)
            {
                // Same slicing as for values: the colors are consumed in node order, surface by
                // surface, and the sequence is re-enumerated per surface.
                surfaces.Add(surface.WithPolygonNodeColors(colors.Skip(skippedCount).Take(surface.NodeCount())));
                skippedCount += surface.NodeCount();
            }

            return new Region3(Id, surfaces, UnitNormal);
        }

        /// <summary>
        /// Returns an enumerable of all nodes in all surfaces in this instance.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<Vector3> Nodes()
        {
            return Surfaces.SelectMany(x => x.Nodes());
        }

        /// <summary>
        /// Returns the total number of nodes in the surface. <see cref="Nodes"/> may return the same node multiple
        /// times. This method returns a total count of returned nodes.
        /// </summary>
        /// <returns></returns>
        public int NodeCount()
        {
            // Shared nodes are counted once per occurrence, matching the length of Nodes().
            return Surfaces.Sum(x => x.NodeCount());
        }

        /// <summary>
        /// Gets the a topological merge of this instance with itself.
        /// The surfaces are assumed to be oriented consistently so that the surface's normal vector points towards the open air.
        /// </summary>
        /// <param name="surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries">Defines how the surface's openings affect the surface.
        /// Set this to true if the openings may cut the boundary polygon (total or partial cut). Set to false, if the openings
        /// are guaranteed to lie on the inside of the boundary. Setting this to false lets the method use a faster algorithm.
        /// </param>
        /// <returns></returns>
        public Region3 Merge(bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
        {
            return Merge(this, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
        }

        /// <summary>
        /// Performs a surface boolean operation with the given operation type on this instance and the given region.
        /// </summary>
        /// <param name="region"></param>
        /// <param name="operation"></param>
        /// <returns></returns>
        public Region3 Merge(Region3 region, GeometryBooleanOperation operation)
        {
            return Merge(this, region, operation);
        }

        /// <summary>
        /// Performs a surface boolean operation with the given operation type on this instance with the region given as the
        /// second argument. Both surfaces are first internally self-merged and then reconstructed of 2D linestrings produced
        /// us NTS (using NetTopologySuite). If the boolean operation is a bit more tricky, this is probably the preferable way.
        /// In comparison <see cref="Merge(Region3, GeometryBooleanOperation)"/> operates directly with the surfaces with no
        /// topological validation at all. That method is preferable when that sort of behaviour is needed.
        /// 
        /// The surfaces are assumed to be oriented consistently so that the surface's normal vector points towards the open air.
        /// </summary>
        /// <param name="region"></param>
        /// <param name="operation"></param>
        /// <param name="selfMergeBeforeOperation">Defines if the instances (this and the other one) should be self-merged before the boolean operation.
        /// Set this to false if their self-merge has been already done before calling this method for possible better performance.</param>
        /// <param name="surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries">Defines how the surface's openings affect the surface.
        /// Set this to true if the openings may cut the boundary polygon (total or partial cut). Set to false, if the openings
        /// are guaranteed to lie on the inside of the boundary. Setting this to false lets the method use a faster algorithm.
        /// Will have an effect only if <see paramref="selfMergeBeforeOperation"/> is false.
        /// </param>
        /// <returns></returns>
        public Region3 Merge(Region3 region, GeometryBooleanOperation operation, bool selfMergeBeforeOperation, 
			bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
		{
			return Merge(this, region, operation, selfMergeBeforeOperation, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
		}

        /// <summary>
        /// Triangulates this region with no Steiner points.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<TriangleMesh3> Triangulate()
        {
            // This is an iterator, so triangulation only runs when the result is enumerated, and
            // it yields exactly one mesh for the whole region.
            yield return Triangulator.Triangulate(this, null);
        }

        /// <summary>
        /// Triangulates this region with a single surface and the given Steiner points.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<TriangleMesh3> Triangulate(IEnumerable<Vector3> steinerPoints)
        {
            yield return Triangulator.Triangulate(this, steinerPoints, null);
        }

        /// <summary>
        /// Triangulates this region with the given settings. Please note that the returned triangles
        /// may not possess all the values or texture coordinates of this polygon. For example, in
        /// triangulation using Triangle, no support for Steiner points with user-defined interpolation
        /// values exists.
        /// The outputted triangles then have those values initialized to null.
        /// </summary>
        /// <param name="settings"></param>
        /// <returns></returns>
        public IEnumerable<TriangleMesh3> Triangulate(TriangulationSettings settings)
		{
			yield return Triangulator.Triangulate(this, settings);
		}

        /// <summary>
        /// Triangulates this region with the given settings. Please note that the returned triangles
        /// may not possess all the values or texture coordinates of this polygon. For example, in
        /// triangulation using Triangle, no support for Steiner points with user-defined interpolation
        /// values exists.
        /// The outputted triangles then have those values initialized to null.
        /// </summary>
        /// <param name="settings"></param>
        /// <param name="steinerPoints">The Steiner points that are to be added to the interior points of the triangulation.</param>
        /// <returns></returns>
        public IEnumerable<TriangleMesh3> Triangulate(IEnumerable<Vector3> steinerPoints, TriangulationSettings settings)
        {
            yield return Triangulator.Triangulate(this, steinerPoints, settings);
        }

        /// <summary>
        /// Triangulates this region with a single surface, the given Steiner points and the given per-node values.
        /// This method takes into account the surfaces with the openings and the openings in the polygon.
        /// If the polygon is planar, a good orientation fo the tricliangle is guaranteed by calling Polygon3.NormaliseOrientation().
        /// This solution is robust even when the polygon is non-planar, but it may not provide a good tessellation. It may
        /// even produce a self-intersecting tessellation if the normal vector of the polygon behaves very badly and
        /// the other vertices unfortunately on a plane lying on their mutual line.
        /// If the underlying library (atm. only Poly2Tri is supported) doesn't support metadata with Steiner points, this
        /// method will throw an InvalidOperationException.
        /// </summary>
        /// <param name="steinerPoints">The Steiner points that are to be added to the interior points of the triangulation.</param>
        /// <param name="values">The values in node positions, mapped to the interior points and surface boundary and openings in the order
        /// they are returned. If the underlying library (Poly2Tri) doesn't support metadata with Steiner
        /// points, this method will throw an InvalidOperationException.</param>
        /// <param name="textureCoordinates">The texture coordinates, mapped to the interior points and surface boundary and openings in the order they are returned.</param>
        /// <param name="colors">The colors, mapped to the interior points and surface boundary and openings in the order they are returned.</param>
        /// <returns></returns>
        public IEnumerable<TriangleMesh3> Triangulate(IEnumerable<Vector3> steinerPoints, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors)
        {
            yield return Triangulator.Triangulate(this, steinerPoints, values, textureCoordinates, colors, null);
        }

        /// <summary>
        /// Triangulates this region with the given settings, Steiner points and the given per-node values.
        /// This method takes into account the surfaces with the openings and the openings in the polygon.
        /// If the polygon is planar, a good orientation fo the tricliangle is guaranteed by calling Polygon3.NormaliseOrientation().
        /// This solution is robust even when the polygon is non-planar, but it may not provide a good tessellation. It may
        /// even produce a self-intersecting tessellation if the normal vector of the polygon behaves very badly and
        /// the other vertices unfortunately on a plane lying on their mutual line.
        /// If the underlying library (atm. only Poly2Tri is supported) doesn't support metadata with Steiner points, this
        /// method will throw an InvalidOperationException.
        /// </summary>
        /// <param name="steinerPoints">The Steiner points that are to be added to the interior points of the triangulation.</param>
        /// <param name="values">The values in node positions, mapped to the interior points and surface boundary and openings in the order
        /// they are returned. If the underlying library (Poly2Tri) doesn't support metadata with Steiner
        /// points, this method will throw an InvalidOperationException.</param>
        /// <param name="textureCoordinates">The texture coordinates, mapped to the interior points and surface boundary and openings in the order they are returned.</param>
        /// <param name="colors">The colors, mapped to the interior points and surface boundary and openings in the order they are returned.</param>
        /// <returns></returns>
        public IEnumerable<TriangleMesh3> Triangulate(IEnumerable<Vector3> steinerPoints, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors, TriangulationSettings settings)
        {
            yield return Triangulator.Triangulate(this, steinerPoints, values, textureCoordinates, colors, settings);
        }

        #region Surface3 <-> Polygon3 methods

        /// <summary>Extrudes the region along the given extrusion vector. If the extrusion vector is perpendicular
        /// to the region's unit normal, an empty mesh is returned.</summary>
        /// <returns></returns>
        public SurfaceMesh3 Extrude(Vector3 extrusion)
        {
			// The sign of this cosine sets the winding of every face below. Zero means the
			// extrusion vector lies in the plane, and no volume results.
			var angleCosine = Vector3.AngleCosine(UnitNormal, extrusion);

			if (angleCosine.AlmostEquals(0))
				return new SurfaceMesh3();

            var nodes = new List<Vector3>();
            var meshSurfaces = new List<MeshSurface>();

            var translation = Transform3.CreateTranslation(extrusion);

			foreach (var surface in Surfaces)
            {
                var bottomFaces = new List<MeshPolygon>();
                var topFaces = new List<MeshPolygon>();

                foreach (var polygon in surface.Polygons)
                {
                    var bottomIndices = new List<int>(polygon.Nodes.Length);
                    var topIndices = new List<int>(polygon.Nodes.Length);

                    for (var i = 0; i < polygon.Nodes.Length; i++)
                    {
						// Each node adds two entries, the bottom one at an even offset and the top
						// one right after it. Node i of a polygon starting at base b is therefore
						// at b + 2i (bottom) and b + 2i + 1 (top).
						var bottomIndex = nodes.Count;
						var topIndex = bottomIndex + 1;
						// b + 2i - 1 is the top entry of the previous node.
						var bottomSpilloverIndex = bottomIndex - 1;

						// The first node wraps to the last node's pair. For a polygon with 4 nodes
						// starting at 0, b - 1 + 8 = 7 is the top of node 3. These indices refer
						// to nodes added later in this loop, which works because the mesh is only
						// built at the end.
						if (i == 0)
							bottomSpilloverIndex += polygon.Nodes.Length * 2;

						// One below the previous top is the previous bottom. For node 0 of that
						// 4-node polygon this is 6.
						var topSpilloverIndex = bottomSpilloverIndex - 1;

						// The side quad for node 0 in the example is {0, 1, 7, 6}. When extruding
						// against the normal, the winding is reversed so the side faces still
						// point outward.
						var meshPolygonNodeIndices = angleCosine > 0
							? new int[] { bottomIndex, topIndex, bottomSpilloverIndex, topSpilloverIndex }
							: new int[] { bottomIndex, topSpilloverIndex, bottomSpilloverIndex, topIndex };

						// Each side quad is a MeshSurface of its own, added before the caps of its
						// surface.
						meshSurfaces.Add(new MeshSurface(new MeshPolygon(meshPolygonNodeIndices)));

						nodes.Add(polygon.Nodes[i]);
						nodes.Add(polygon.Nodes[i].Transform(translation));

						bottomIndices.Add(bottomIndex);
                        topIndices.Add(topIndex);
                    }

                    if (angleCosine > 0)
                    {
                        // Extruding along the normal, the bottom cap faces away from the extrusion
                        // and is reversed, while the top keeps the original winding. The else
                        // branch mirrors this.
                        bottomFaces.Add(new MeshPolygon(bottomIndices).Reverse());
                        topFaces.Add(new MeshPolygon(topIndices));
                    }
                    else
                    {
                        bottomFaces.Add(new MeshPolygon(bottomIndices));
                        topFaces.Add(new MeshPolygon(topIndices).Reverse());
                    }
                }

                // All polygons of a surface, openings included, share one bottom and one top
                // MeshSurface, so the holes stay holes in the caps.
                meshSurfaces.Add(new MeshSurface(bottomFaces));
                meshSurfaces.Add(new MeshSurface(topFaces));
            }

            return new SurfaceMesh3(nodes, meshSurfaces);
        }

        #endregion

        #region NetTopologySuite

        /// <summary>
        /// Returns the internal geometry buffered with 2D algorithms with radius distance.
        /// </summary>
        /// <returns></returns>
        public Region3 Buffer(double distance)
        {
            // The buffer runs on the 2D projection and is mapped back into the original plane.
            // Buffer2D, by contrast, works on the coordinates as they are.
            return Region2D.Buffer2D(distance).Transform(Transform2D.Inverse);
        }

        /// <summary>
        /// Returns the internal geometry buffered with 2D algorithms with radius distance.
        /// </summary>
        /// <returns></returns>
        public Region3 Buffer2D(double distance)
        {
            // A region without area is returned unchanged. A null result from the buffer passes
            // through as null instead of throwing.
            if (!HasZeroArea())
                return NetTopologySuite.BufferRegion(this, distance)?.WithId(Id);
            else
                return this;
        }

        /// <summary>
        /// Returns the internal geometry buffered with 2D algorithms with radius distance.
        /// </summary>
        /// <returns></returns>
        public Region3 Buffer2D(double distance, int segmentsPerQuadrant)
        {
            if (!HasZeroArea())
                return NetTopologySuite.BufferRegion(this, distance, segmentsPerQuadrant)?.WithId(Id);
            else
                return this;
        }

        /// <summary>
        /// Returns the internal geometry buffered with 2D algorithms with radius distance.
        /// </summary>
        /// <returns></returns>
        public Region3 Buffer2D(double distance, double mitreLimit)
        {
			if (!HasZeroArea())
                return NetTopologySuite.BufferRegion(this, distance, mitreLimit)?.WithId(Id);
            else
                return this;
        }

        /// <summary>
        /// Returns the internal geometry densified.
        /// </summary>
        /// <returns></returns>
        public Region3 Densify2D(double maxEdgeLength)
        {
            // Unlike the buffer overloads, a null result here would throw at WithId.
            if (!HasZeroArea())
                return NetTopologySuite.DensifyRegion(this, maxEdgeLength).WithId(Id);
            else
                return this;
        }

        #endregion

        #region 2D

        public GeometrySpatialRelationship<Region3, Region3> Relate2D(Region3 region)
        {
            return NetTopologySuite.RegionRelate(this, region);
        }

        /// <summary>
        /// Returns true if this region contains the query region (as they are in the 2D transformed space).
        /// </summary>
        /// <param name="region"></param>
        /// <returns></returns>
        public bool Contains2D(Region3 region)
        {
            return NetTopologySuite.RegionContains(this, region);
        }

        /// <summary>
        /// Returns the distance between the nearest points of this and regions
        /// (as they are in the 2D transformed space).
        /// </summary>
        /// <param name="region"></param>
        /// <returns></returns>
        public double Distance2D(Region3 region)
        {
            return NetTopologySuite.RegionRegionDistance(this, region);
        }

        /// <summary>
        /// Returns a semantically interpretable relationship from another geometry to this one.
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public GeometrySpatialRelationship<Region3, Vector3> Relate2D(Vector3 point)
        {
            return NetTopologySuite.RegionRelate(this, point);
        }

        /// <summary>
        /// Returns true if the point 2D belongs to this region or its boundary. Topological operation.
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public bool Contains2D(Vector3 point, bool onEdgeIsInside, bool evaluateOpenings)
		{
			// An axis-aligned rectangle is answered from its bounding box, which skips the NTS
			// distance queries. Such a region has no openings, so evaluateOpenings does not matter
			// here.
			if (IsAxisAlignedBox2d)
			{
				if (onEdgeIsInside)
					return BoundingBox.ContainsInclusiveFuzzy(point.ToVector2());
				else
					return BoundingBox.ContainsExclusiveFuzzy(point.ToVector2());
			}

			if (evaluateOpenings)
			{
				// A point counts as inside when its distance to the area is effectively zero.
				// Excluding edges additionally requires it to be off the boundary.
				if (onEdgeIsInside)
					return DistanceToArea2D(point).AlmostEquals(0);
				else
					return DistanceToArea2D(point).AlmostEquals(0) && !DistanceToBoundary2D(point).AlmostEquals(0);
			}
			else
			{
				// Ignoring openings is done by testing against the boundaries-only region. That
				// region has no holes, so asking it to evaluate openings changes nothing.
				return Boundaries.Contains2D(point, onEdgeIsInside, evaluateOpenings: true);
			}
		}

		/// <summary>
		/// Returns -1 if the point is outside the region, 1 if it is inside and 0 if it is on the boundary.
		/// </summary>
		/// <param name="point"></param>
		/// <returns></returns>
		public int CalculateRegionPointRelation2D(Vector3 point)
        {
            // Both distances use the tolerance of AlmostEquals, so points very close to an edge
            // report 0 rather than -1 or 1.
            if (!DistanceToArea2D(point).AlmostEquals(0))
                return -1;
            else
                return DistanceToBoundary2D(point).AlmostEquals(0) ? 0 : 1;
        }

        /// <summary>
        /// Returns the distance from the given point to the area of this region.
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public double DistanceToArea2D(Vector3 point)
        {
            return NetTopologySuite.RegionAreaPointDistance(this, point);
        }

        /// <summary>
        /// Returns the distance from the given point to the boundary of this region.
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public double DistanceToBoundary2D(Vector3 point)
        {
            return NetTopologySuite.RegionBoundaryPointDistance(this, point);
        }

		/// <summary>
		/// Legacy, naive implementation. Please do not use for real operations.
		/// </summary>
		/// <param name="p"></param>
		/// <returns></returns>
		private bool Contains2DInternal(Vector3 p, bool onEdgeIsInside, bool evaluateOpenings)
        {
            return Surfaces.Any(surface => surface.Contains2D(p, onEdgeIsInside, evaluateOpenings));
        }

        #endregion

        public override string ToString()
        {
            return $"n^ = {UnitNormal}, N = {Surfaces.Length}, A = {Area.ToNumericString()}, id = {Id}";
		}

		public IEnumerable<LineString3> ToLineStrings()
		{
			return Surfaces.SelectMany(x => x.ToLineStrings());
		}

		#endregion

		#region Static methods

		public static Region3 Aggregate(params Region3[] regions)
		{
			// Equivalent to the enumerable overload. Passing a null array throws there at
			// SelectMany.
			return Aggregate(regions.AsEnumerable());
		}

		/// <summary>
		/// Combines the skeletal geometries in the area collections.
		/// </summary>
		/// <param name="regions"></param>
		/// <returns></returns>
		public static Region3 Aggregate(IEnumerable<Region3> regions)
		{
			// Surfaces are concatenated without merging or validation, and without a normal. The
			// result's normal comes from its largest surface.
			return new Region3(regions.SelectMany(r => r.Surfaces));
		}

		/// <summary>
		/// Returns a new figure that results from self-merging the give figure. The 
		/// surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries argument defines that the polygon openings
		/// in the surfaces should be evaluted creating complex boundaries. If the argument is true,
		/// more exhaustive calculations will take place. If no openings are included in the model
		/// or the openings are guaranteed to lie purely inside the surface boundaries, the argument
		/// can be safely set to false.
		/// </summary>
		/// <param name="region"></param>
		/// <returns></returns>
		public static Region3 Merge(Region3 region, bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
        {
			// RegionBoolean.SelfMerge signals failure with null. One retry follows in the other
			// mode.
			var result = RegionBoolean.SelfMerge(region, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);

			if (result == null)
			{
				// The mode is toggled before the retry and toggled back after it, so the next
				// caller sees the original mode again. This assumes no other thread uses
				// RegionBoolean at the same time.
				RegionBoolean.ToggleMode();
				result = RegionBoolean.SelfMerge(region, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
				RegionBoolean.ToggleMode();
			}

			// A result from either attempt gets the input's id. If both attempts failed, null is
			// returned.
			return result?.WithId(region.Id);
		}

		public static Region3 Merge(IEnumerable<Region3> regions, bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
		{
			// The regions are concatenated first and then self-merged as one, so overlaps between
			// different regions are resolved together.
			return Merge(Aggregate(regions), surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
		}

        public static Region3 Merge(Region3 a, Region3 b, GeometryBooleanOperation operation)
        {
            return RegionBoolean.Merge(a, b, operation);
        }

		/// <summary>
		/// Returns a result of the given surface boolean operation while performing internal self-merging operation. Please note that
		/// in some cases the internal self-merging may not successful, which will lead to a null return value.
		/// </summary>
		/// <param name="a"></param>
		/// <param name="b"></param>
		/// <param name="operation"></param>
		/// <param name="selfMergeBeforeOperation"></param>
		/// <returns></returns>
		public static Region3 Merge(Region3 a, Region3 b, GeometryBooleanOperation operation, bool selfMergeBeforeOperation, 
			bool surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
		{
			return RegionBoolean.Merge(a, b, operation, selfMergeBeforeOperation, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries);
		}

		#endregion

		/// <summary>
		/// A test method (not meant for real functionality).
		/// </summary>
		/// <returns></returns>
		public static Region3 TestRegion()
        {
            var x1 = new Polygon3(new[] {
                new Vector3(0, 0, 0),
                new Vector3(20,  0, 0),
                new Vector3(20,  10, 0),
                new Vector3(15,  2, 0),
                new Vector3(10,  12, 0),
                new Vector3(5,  10, 0),
                new Vector3(0, 5, 0),
            });
            var x2 = new Polygon3(new[] {
                new Vector3(6, 8, 0),
                new Vector3(10, 6, 0),
                new Vector3(8, 3, 0),
                new Vector3(7, 6, 0),
                new Vector3(3, 4, 0),
            });

            return new Region3(new Surface3(new[] { x1, x2 }));
        }

        public static Region3 TestSquareWithSquareHole()
        {
            var outer = Polygon3.CreateRectangle(length: 4.0, width: 4.0);
            // The inner rectangle is reversed so it winds opposite to the outer one, as an
            // opening.
            var inner = Polygon3.CreateRectangle(length: 2.0, width: 2.0).Reverse();

            return new Region3(new Surface3(new[] { outer, inner }));
        }

        public static Region3 TestSelfIntersectionWithSelfIntersectionHole()
        {
            var outer = new Polygon3(new Vector3[] { new Vector3(0, 2, 0), new Vector3(9, 2, 0), new Vector3(7, 0, 0), new Vector3(7, 9, 0), new Vector3(9, 7, 0), new Vector3(0, 7, 0), new Vector3(2, 9, 0), new Vector3(2, 0, 0) });
            var inner = new Polygon3(new Vector3[] { new Vector3(3, 4, 0), new Vector3(6, 4, 0), new Vector3(5, 3, 0), new Vector3(5, 6, 0), new Vector3(6, 5, 0), new Vector3(3, 5, 0), new Vector3(4, 6, 0), new Vector3(4, 3, 0) });
            // Reversed so the hole winds against the outer polygon.
            inner = inner.Reverse();

            return new Region3(new Surface3(new[] { outer, inner }));
        }

        #region IEquatable implementation

        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other))
                return true;

            if (other == null)
                return false;

            if (GetType() != other.GetType())
                return false;

            // The type check above ensures a subclass instance never equals a base instance
            // through this path.
            return Equals((Region3)other);
        }

        public bool Equals(Region3 other)
        {
            if (other == null)
                return false;

            // The fields are compared directly rather than through the properties, so a normal
            // that was not given differs from one that was given explicitly.
            var comparer = new MemberwiseSingleObjectComparer();

            if (comparer.Equals(_Id, other._Id) == false)
                return false;

            if (comparer.Equals(_Surfaces, other._Surfaces) == false)
                return false;

            if (comparer.Equals(_UnitNormal, other._UnitNormal) == false)
                return false;

            return true;
        }

        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;

            // Only the id and normal feed the hash. Instances that are equal share both, so they
            // hash alike, while the surfaces themselves never need hashing.
            _hashCodeCache = HashCodeCreator.Create(
                _Id?.GetHashCode() ?? 0,
                _UnitNormal?.GetHashCode() ?? 0
            );

            return _hashCodeCache.Value;
        }

        #endregion
    }
}
