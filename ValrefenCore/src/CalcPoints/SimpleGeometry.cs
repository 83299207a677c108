/*
 * Holds an immutable bundle of 3D geometry (regions, an optional mask region, line strings, and
 * point positions with optional directions) that can be serialized through data contracts. Every
 * constructor funnels into the four-argument one, which turns null collections into empty arrays
 * and leaves the mask unset. The With methods return altered copies made by a memberwise clone
 * that first clears the cached bounding box and hash code, so a cache never outlives the fields it
 * was computed from. Equality compares all five serialized fields, while the hash code depends
 * only on the mask region.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class SimpleGeometry : IEquatable<SimpleGeometry>, IAxisAlignedBoundingBox3
    {
        [DataMember(Name = "Regions")]
        private ImmutableArray<Region3> _Regions;

        [DataMember(Name = "MaskRegion")]
        private Region3 _MaskRegion;

        [DataMember(Name = "Lines")]
        private ImmutableArray<LineString3> _Lines;

        [DataMember(Name = "PointPositions")]
        private ImmutableArray<Vector3> _PointPositions;

        [DataMember(Name = "PointDirections")]
        private ImmutableArray<Vector3> _PointDirections;

        /// <summary>
        /// Lazily filled by BoundingBox. It is not a data member, so a deserialized instance starts
        /// with it null and computes it on first access.
        /// </summary>
        private AxisAlignedBoundingBox3 _BoundingBox;

        /// <summary>
        /// Lazily filled by GetHashCode; null means not yet computed. Like the bounding box, it is
        /// not serialized.
        /// </summary>
        private int? _hashCodeCache;


        public SimpleGeometry()
            : this((Region3)null)
        {
        }

        public SimpleGeometry(Region3 region)
            : this(new[] { region })
        {
        }

        public SimpleGeometry(LineString3 line)
            : this(new[] { line })
        {
        }

        public SimpleGeometry(IEnumerable<Region3> regions)
            : this(regions, null, null, null)
        {
        }

        public SimpleGeometry(IEnumerable<LineString3> lines)
            : this(null, lines, null, null)
        {
        }

        public SimpleGeometry(IEnumerable<Vector3> pointPositions)
            : this(pointPositions, null)
        {
        }

        public SimpleGeometry(IEnumerable<Vector3> pointPositions, IEnumerable<Vector3> pointDirections)
            : this(null, null, pointPositions, pointDirections)
        {
        }

        public SimpleGeometry(IEnumerable<Region3> regions, IEnumerable<LineString3> lines)
            : this(regions, lines, null, null)
        {
        }

        public SimpleGeometry(IEnumerable<Region3> regions, IEnumerable<Vector3> pointPositions)
            : this(regions, pointPositions, null)
        {
        }

        public SimpleGeometry(IEnumerable<Region3> regions, IEnumerable<Vector3> pointPositions, IEnumerable<Vector3> pointDirections)
            : this(regions, null, pointPositions, pointDirections)
        {
        }

        public SimpleGeometry(IEnumerable<LineString3> lines, IEnumerable<Vector3> pointPositions)
            : this(lines, pointPositions, null)
        {
        }

        public SimpleGeometry(IEnumerable<LineString3> lines, IEnumerable<Vector3> pointPositions, IEnumerable<Vector3> pointDirections)
            : this(null, lines, pointPositions, pointDirections)
        {
        }

        public SimpleGeometry(IEnumerable<Region3> regions, IEnumerable<LineString3> lines, IEnumerable<Vector3> pointPositions)
            : this(regions, lines, pointPositions, null)
        {
        }

        public SimpleGeometry(IEnumerable<Region3> regions, IEnumerable<LineString3> lines, IEnumerable<Vector3> pointPositions, IEnumerable<Vector3> pointDirections)
        {
            // ToImmutableArray takes a snapshot, so later changes to the caller's collection do
            // not reach this object. Null inputs become empty arrays, so geometry built by a
            // constructor never holds a default ImmutableArray.
            _Regions = (regions ?? Enumerable.Empty<Region3>()).ToImmutableArray();
            // No constructor sets a mask. The only way to set one is WithMaskRegion on an existing
            // instance.
            _MaskRegion = null;
            _Lines = (lines ?? Enumerable.Empty<LineString3>()).ToImmutableArray();
            _PointPositions = (pointPositions ?? Enumerable.Empty<Vector3>()).ToImmutableArray();
            _PointDirections = (pointDirections ?? Enumerable.Empty<Vector3>()).ToImmutableArray();
        }

        /// <summary>
        /// The clone shares the existing immutable arrays, so copying is cheap. Both caches must be
        /// reset before the action runs. For example, WithMaskRegion changes the only input of the
        /// hash code, and a stale cached hash would misplace the copy in hash-based collections.
        /// </summary>
        private SimpleGeometry ShallowCopyWith(Action<SimpleGeometry> action)
        {
            var copy = (SimpleGeometry)MemberwiseClone();
            copy._BoundingBox = null;
            copy._hashCodeCache = null;
            action(copy);
            return copy;
        }


        public ImmutableArray<Region3> Regions => _Regions;

        public SimpleGeometry WithRegions(ImmutableArray<Region3> value)
        {
            return ShallowCopyWith(copy => copy._Regions = value);
        }

        public Region3 MaskRegion => _MaskRegion;

        public SimpleGeometry WithMaskRegion(Region3 value)
        {
            return ShallowCopyWith(copy => copy._MaskRegion = value);
        }

        public ImmutableArray<LineString3> Lines => _Lines;

        public SimpleGeometry WithLines(ImmutableArray<LineString3> value)
        {
            return ShallowCopyWith(copy => copy._Lines = value);
        }

        public ImmutableArray<Vector3> PointPositions => _PointPositions;

        public SimpleGeometry WithPointPositions(ImmutableArray<Vector3> value)
        {
            return ShallowCopyWith(copy => copy._PointPositions = value);
        }

        public ImmutableArray<Vector3> PointDirections => _PointDirections;

        public SimpleGeometry WithPointDirections(ImmutableArray<Vector3> value)
        {
            return ShallowCopyWith(copy => copy._PointDirections = value);
        }


        public AxisAlignedBoundingBox3 BoundingBox
        {
            get
            {
                // The overall box is the union of three boxes, built from regions, lines and point
                // positions. Point directions and the mask region do not affect it.
                return _BoundingBox ?? (_BoundingBox = new AxisAlignedBoundingBox3(new[]
                {
                    new AxisAlignedBoundingBox3(Regions),
                    new AxisAlignedBoundingBox3(Lines),
                    new AxisAlignedBoundingBox3(PointPositions)
                }));
            }
        }

        /// <summary>
        /// Only regions, lines and point positions count. An instance holding just a mask or just
        /// directions reports false.
        /// </summary>
        public bool HasGeometry => (Regions.Length + Lines.Length + PointPositions.Length) != 0;


        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other))
                return true;

            if (other == null)
                return false;

            // Requires the exact same runtime type, so a derived instance never equals a base
            // instance even when every field matches.
            if (!GetType().Equals(other.GetType()))
                return false;

            return Equals((SimpleGeometry)other);
        }

        public bool Equals(SimpleGeometry other)
        {
            if (other == null)
                return false;

            // Compares field by field and returns false at the first mismatch.
            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals((object)_Regions, (object)other._Regions))
                return false;

            if (!comparer.Equals(_MaskRegion, other._MaskRegion))
                return false;

            if (!comparer.Equals((object)_Lines, (object)other._Lines))
                return false;

            if (!comparer.Equals((object)_PointPositions, (object)other._PointPositions))
                return false;

            if (!comparer.Equals((object)_PointDirections, (object)other._PointDirections))
                return false;

            return true;
        }

        public override int GetHashCode()
        {
            // Only the mask region feeds the hash, and a null mask contributes 0. Instances that
            // differ only in regions, lines or points therefore share a hash code. That is
            // consistent with Equals, which compares these fields, but it can lead to many
            // collisions.
            return (_hashCodeCache ?? (_hashCodeCache = HashCodeCreator.Create(new[] { _MaskRegion?.GetHashCode() ?? 0 }))).Value;
        }
    }
}
