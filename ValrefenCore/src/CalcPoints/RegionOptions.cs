/*
 * Holds the settings for laying out calculation points over a 3D region and turns them into a
 * local working frame for that region. Instances are never changed after construction: each With
 * method clones the object, changes one field and returns the clone, and the points offset is kept
 * wrapped to the point spacing. CalculateModifiedRegionTransform picks an alignment edge through
 * CalculateRegionAlignmentEdge and builds a transform that lays the region flat.
 * CalculateModifiedRegion uses that transform to shrink the region by the boundary offset, cut out
 * a mask and lift it by the Z offset. Equality and a cached hash cover all thirteen serialized
 * fields.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class RegionOptions : IEquatable<RegionOptions>
    {
        [DataMember(Name = "PointSpacing")]
        private Vector2 _PointSpacing;

        [DataMember(Name = "PointsOffset")]
        private Vector3 _PointsOffset;

        [DataMember(Name = "BoundaryOffset")]
        private double _BoundaryOffset;

        [DataMember(Name = "MaskOffset")]
        private double _MaskOffset;

        /// <summary>
        /// The serialized name is "Rotation", not the field name, so renaming the field leaves
        /// stored data readable but changing Name does not.
        /// </summary>
        [DataMember(Name = "Rotation")]
        private double _PointsRotation;

        [DataMember(Name = "AutoRotatePoints")]
        private bool _AutoRotatePoints;

        [DataMember(Name = "CenterPoints")]
        private bool _CenterPoints;

        [DataMember(Name = "IncludePointsInHoles")]
        private bool _IncludePointsInHoles;

        [DataMember(Name = "IncludePointsOnBoundaries")]
        private bool _IncludePointsOnBoundaries;

        [DataMember(Name = "MeterAiming")]
        private MeterAimingOptions _MeterAiming;

        [DataMember(Name = "Origin")]
        private Vector3 _Origin;

        [DataMember(Name = "Direction")]
        private Vector3 _Direction;

        [DataMember(Name = "RemovePointsFromSolids")]
        private bool _RemovePointsFromSolids;

        /// <summary>
        /// Caches the hash, which is only sound because fields never change after construction; it
        /// carries no DataMember, so it is neither stored nor read back.
        /// </summary>
        private int? _hashCodeCache;

        #region Constructors

        /// <summary>
        /// Every shorter constructor passes nulls or defaults down to the full constructor. The
        /// defaults are spacing 2 by 2, Normal meter aiming, a zero offset, auto-rotate and
        /// centring on, and the other flags off.
        /// </summary>
        public RegionOptions() : this(pointSpacing: null) { }

        public RegionOptions(Vector2 pointSpacing) : this(pointSpacing, meterAiming: null) { }

        public RegionOptions(Vector2 pointSpacing, MeterAimingOptions meterAiming)
            : this(pointSpacing, meterAiming, pointsOffset: null, boundaryOffset: 0, pointsRotation: 0, autoRotatePoints: true, centerPoints: true, includePointsInHoles: false, includePointsOnBoundaries: false) { }

        public RegionOptions(Vector2 pointSpacing, MeterAimingOptions meterAiming, Vector3 pointsOffset, double boundaryOffset, double pointsRotation, bool autoRotatePoints, bool centerPoints, bool includePointsInHoles, bool includePointsOnBoundaries)
            : this(pointSpacing, meterAiming, pointsOffset, boundaryOffset, pointsRotation, autoRotatePoints, centerPoints, includePointsInHoles, includePointsOnBoundaries, origin: null, removePointsFromSolids: false) { }

        public RegionOptions(
            Vector2 pointSpacing
            , MeterAimingOptions meterAiming
            , Vector3 pointsOffset
            , double boundaryOffset
            , double pointsRotation
            , bool autoRotatePoints
            , bool centerPoints
            , bool includePointsInHoles
            , bool includePointsOnBoundaries
            , Vector3 origin
            , bool removePointsFromSolids)
        {
            _PointSpacing = pointSpacing ?? new Vector2(2, 2);
            _MeterAiming = meterAiming ?? new MeterAimingOptions(MeterAimingMode.Normal);
            // The spacing is assigned first because the offset is wrapped against it.
            _PointsOffset = ValidatePointsOffset(pointsOffset ?? Vector3.Origin, _PointSpacing);
            _BoundaryOffset = boundaryOffset;
            // No constructor takes a mask offset or a direction, so a freshly built instance has a
            // zero mask offset and Direction at its default; only WithMaskOffset and WithDirection
            // set them.
            _MaskOffset = 0;
            _PointsRotation = pointsRotation;
            _AutoRotatePoints = autoRotatePoints;
            _CenterPoints = centerPoints;
            _IncludePointsInHoles = includePointsInHoles;
            _IncludePointsOnBoundaries = includePointsOnBoundaries;
            _Origin = origin;
            _RemovePointsFromSolids = removePointsFromSolids;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Clears the cached hash before the edit runs, otherwise the copy would return the hash of
        /// the object it was cloned from.
        /// </summary>
        private RegionOptions ShallowCopyWith(Action<RegionOptions> action)
        {
            var copy = (RegionOptions)MemberwiseClone();
            copy._hashCodeCache = null;
            action.Invoke(copy);
            return copy;
        }

        public Vector2 PointSpacing => _PointSpacing;

        public RegionOptions WithPointSpacing(Vector2 value)
        {
            return ShallowCopyWith(copy =>
            {
                copy._PointSpacing = value;
                // Re-wraps the current, already wrapped offset against the new spacing, so the
                // wrapping cannot be undone. An X offset of 3 stays 3 under spacing 4, becomes 1
                // under spacing 2, and stays 1 when the spacing goes back to 4.
                copy._PointsOffset = ValidatePointsOffset(PointsOffset, value);
            });
        }

        public Vector3 PointsOffset => _PointsOffset;

        public RegionOptions WithPointsOffset(Vector3 value)
            => ShallowCopyWith(copy => copy._PointsOffset = ValidatePointsOffset(value, PointSpacing));

        /// <summary>
        /// C# remainder keeps the sign of the dividend, so an X offset of 5 with spacing 2 becomes
        /// 1 and -5 becomes -1. Z is passed through unchanged.
        /// </summary>
        private static Vector3 ValidatePointsOffset(Vector3 offset, Vector2 spacing)
        {
            //PointsOffset is a three dimensional vector because it is used in a 3d space, even though only X and Y are wrapped here
            return offset.WithX(offset.X % spacing.X).WithY(offset.Y % spacing.Y);
        }

        public double BoundaryOffset => _BoundaryOffset;

        public RegionOptions WithBoundaryOffset(double value)
            => ShallowCopyWith(copy => copy._BoundaryOffset = value);

        public double MaskOffset => _MaskOffset;

        public RegionOptions WithMaskOffset(double value)
            => ShallowCopyWith(copy => copy._MaskOffset = value);


        public double PointsRotation => _PointsRotation;

        public RegionOptions WithPointsRotation(double value)
            => ShallowCopyWith(copy => copy._PointsRotation = value);


        public bool AutoRotatePoints => _AutoRotatePoints;

        public RegionOptions WithAutoRotatePoints(bool value)
            => ShallowCopyWith(copy => copy._AutoRotatePoints = value);


        public bool CenterPoints => _CenterPoints;

        public RegionOptions WithCenterPoints(bool value)
            => ShallowCopyWith(copy => copy._CenterPoints = value);


        public bool IncludePointsInHoles => _IncludePointsInHoles;

        public RegionOptions WithIncludePointsInHoles(bool value)
            => ShallowCopyWith(copy => copy._IncludePointsInHoles = value);


        public bool IncludePointsOnBoundaries => _IncludePointsOnBoundaries;

        public RegionOptions WithIncludePointsOnBoundaries(bool value)
            => ShallowCopyWith(copy => copy._IncludePointsOnBoundaries = value);


        public MeterAimingOptions MeterAiming => _MeterAiming;

        public RegionOptions WithMeterAiming(MeterAimingOptions value)
            => ShallowCopyWith(copy => copy._MeterAiming = value);


        public Vector3 Origin => _Origin;

        public RegionOptions WithOrigin(Vector3 value)
            => ShallowCopyWith(copy => copy._Origin = value);


        public Vector3 Direction => _Direction;

        public RegionOptions WithDirection(Vector3 value)
            => ShallowCopyWith(copy => copy._Direction = value);


        public bool RemovePointsFromSolids => _RemovePointsFromSolids;

        public RegionOptions WithRemovePointsFromSolids(bool value)
            => ShallowCopyWith(copy => copy._RemovePointsFromSolids = value);


        #endregion

        #region Methods

        public IEnumerable<Region3> CalculateModifiedRegions(IEnumerable<Region3> regions, Region3 maskRegion, bool bufferAndOffsetOnly)
        {
            // Regions for which CalculateModifiedRegion returns null are dropped, so the output
            // can be shorter than the input.
            var result = regions.Select(r => CalculateModifiedRegion(r, maskRegion, bufferAndOffsetOnly)).WhereNotNullValrefen();
            return result;
        }

        /// <summary>
        /// Works in the frame from CalculateModifiedRegionTransform. The mask is taken into that
        /// same frame before it is subtracted. The result stays in that frame unless
        /// bufferAndOffsetOnly asks for original coordinates.
        /// </summary>
        public Region3 CalculateModifiedRegion(Region3 region, Region3 maskRegion, bool bufferAndOffsetOnly)
        {
            var transform = CalculateModifiedRegionTransform(region);

            // Buffers by the negated BoundaryOffset, so a positive boundary offset of 0.5 buffers
            // the region by -0.5.
            var buffered = region.Transform(transform).Buffer2D(-BoundaryOffset);
            if (maskRegion != null)
            {
                maskRegion = maskRegion.Transform(transform);
                // The mask is buffered by a positive MaskOffset, the opposite sign from the region
                // buffer.
                maskRegion = maskRegion.Buffer2D(MaskOffset);
                // The region's Id is copied onto the subtraction result. If the subtraction yields
                // null, the buffered region is kept without the mask cut out.
                var merged = buffered.Merge(maskRegion, GeometryBooleanOperation.Subtract)?.WithId(buffered.Id);
                if (merged != null)
                    buffered = merged;
            }

            // Because the region's normal was turned onto Z, this Z translation moves the region
            // along its own normal by PointsOffset.Z. The null-conditional handles a buffer that
            // produced no region.
            buffered = buffered?.Transform(Transform3.CreateTranslation(new Vector3(0, 0, PointsOffset.Z)));
            if (bufferAndOffsetOnly)
            {
                return buffered?.Transform(transform.Inverse);
            }

            return buffered;
        }

        /// <summary>
        /// Zero-area regions get the identity. Otherwise the steps run in a fixed order: rotate the
        /// normal onto Z, move the alignment edge's start to the origin, turn that edge onto X,
        /// then rotate about Z. The last step takes minus PointsRotation converted to radians.
        /// </summary>
        public Transform3 CalculateModifiedRegionTransform(Region3 region)
        {
            if (region.HasZeroArea())
                return Transform3.Identity;

            var transform = Transform3.CreateRotation(region.UnitNormal, Vector3.UnitZ);
            // The edge is chosen in original coordinates and then passed through the rotation-only
            // transform, so its start and direction are measured in the flattened frame.
            var regionAlignmentEdge = CalculateRegionAlignmentEdge(region, transform).Transform(transform);
            transform = transform.TranslateToOrigin(regionAlignmentEdge.P1);
            transform = transform.RotateAlign(regionAlignmentEdge.Direction, Vector3.UnitX);
            transform = transform.Rotate(Transform3.RotationAxis.Z, -ValrefenUnitConversion.ToRadians(PointsRotation));
            return transform;
        }

        /// <summary>
        /// Returns an edge in the region's original coordinates; only its start point and direction
        /// are used by the transform. The rules are tried in order: auto-rotate, an explicit
        /// Direction, a horizontal region, a vertical region, and finally the longest edge.
        /// </summary>
        public LineSegment3 CalculateRegionAlignmentEdge(Region3 region, Transform3 transform)
        {
            if (AutoRotatePoints)
            {
                var polygon = region.LargestSurface.Boundary;
                var longestEdge = polygon.LongestEdge();
                // Collects every edge of the largest surface's outer boundary whose length almost
                // equals the longest. The longest edge is itself in this list, so the count is at
                // least one.
                var otherEdges = polygon.Edges.Where(e => e.Length.AlmostEquals(longestEdge.Length)).ToList();
                // On ties, each candidate is measured by the angle its direction makes with X
                // after the flattening transform. The first candidate with the smallest angle
                // wins.
                if (otherEdges.Count > 1)
                {
                    //There are multiple (usually perpendicular) edges of the same size
                    //We want to orient the region according to the first point in the measurement
                    //Orient all candidate edges towards the X direction and get the angle from X
                    //align the fist orientation that is closest to X direction

                    var angles = otherEdges.Select(e =>
                        {
                            // Translates so the candidate's start sits at the origin, which leaves
                            // only its direction to compare with X.
                            var t1 = transform.TranslateToOrigin(e.P1);
                            var transformed = e.Transform(t1);
                            var angle = Vector3.Angle(transformed.Direction, Vector3.UnitX);
                            return angle;
                        })
                        .ToList();

                    //find the index of the minimum value in the angles list.
                    var minimumAngle = angles.Min();
                    // Exact comparison is sound here because minimumAngle was taken from this same
                    // list. FindIndex therefore returns the earliest tied candidate.
                    var index = angles.FindIndex(a => a == minimumAngle);
                    return otherEdges[index];
                }
                return otherEdges.First();
            }
            // The segment starts at Vector3.Origin, not at a region node, so the translation step
            // works relative to the world origin.
            if (Direction != null)
            {
                return new LineSegment3(Vector3.Origin, Vector3.Origin + Direction);
            }
            // Only an upward normal (Z near 1) matches here. A downward normal matches neither
            // this test nor the vertical one and ends at the longest-edge fallback.
            if (region.UnitNormal.Z.AlmostEquals(1))
            {
                //Fill horizontal region in X direction
                var first = region.Nodes().First();
                var direction = Vector3.UnitX;
                return new LineSegment3(first, first + direction);
            }
            if (region.UnitNormal.Z.AlmostEquals(0))
            {
                //Fill vertical region perpendicularly to normal in Z direction
                var first = region.Nodes().First();
                // Gives a horizontal direction lying in the region's plane. For a normal of UnitX,
                // UnitZ crossed with UnitX is UnitY.
                var direction = Vector3.CrossProduct(Vector3.UnitZ, region.UnitNormal).Unit();
                return new LineSegment3(first, first + direction);
            }
            return region.LargestSurface.Boundary.LongestEdge();
        }

        /// <summary>
        /// Maps the local X axis of the working frame back to world space, so text runs along the
        /// rows of laid-out points.
        /// </summary>
        public Vector3 CalculateTextDirection(Region3 region)
        {
            if (region.HasZeroArea())
                return Vector3.UnitX;

            var transform = CalculateModifiedRegionTransform(region);
            return Vector3.UnitX.Transform(transform.Inverse).Unit();
        }

        #endregion

        #region Equality

        public override bool Equals(object other)
        {
            if (object.ReferenceEquals(this, other))
                return true;
            if (other == null)
                return false;
            // Requires the exact same runtime type, so a subclass instance never equals a base
            // instance even with identical fields.
            if (GetType() != other.GetType())
                return false;
            return Equals((RegionOptions)other);
        }

        public bool Equals(RegionOptions other)
        {
            if (other == null)
                return false;

            // Compares all thirteen serialized fields; the hash cache is left out. A field added
            // to the class must also be added here and in GetHashCode.
            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_PointSpacing, other._PointSpacing))
                return false;
            if (!comparer.Equals(_PointsOffset, other._PointsOffset))
                return false;
            if (!comparer.Equals(_BoundaryOffset, other._BoundaryOffset))
                return false;
            if (!comparer.Equals(_MaskOffset, other._MaskOffset))
                return false;
            if (!comparer.Equals(_PointsRotation, other._PointsRotation))
                return false;
            if (!comparer.Equals(_AutoRotatePoints, other._AutoRotatePoints))
                return false;
            if (!comparer.Equals(_CenterPoints, other._CenterPoints))
                return false;
            if (!comparer.Equals(_IncludePointsInHoles, other._IncludePointsInHoles))
                return false;
            if (!comparer.Equals(_IncludePointsOnBoundaries, other._IncludePointsOnBoundaries))
                return false;
            if (!comparer.Equals(_MeterAiming, other._MeterAiming))
                return false;
            if (!comparer.Equals(_Origin, other._Origin))
                return false;
            if (!comparer.Equals(_Direction, other._Direction))
                return false;
            if (!comparer.Equals(_RemovePointsFromSolids, other._RemovePointsFromSolids))
                return false;

            return true;
        }

        /// <summary>
        /// Combines the same thirteen fields that Equals compares. Null reference fields contribute
        /// zero, and the result is cached after the first call.
        /// </summary>
        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;

            unchecked
            {
                var codes = new[]
                            {
                                _PointSpacing?.GetHashCode() ?? 0,
                                _PointsOffset?.GetHashCode()??0,
                                _BoundaryOffset.GetHashCode(),
                                _MaskOffset.GetHashCode(),
                                _PointsRotation.GetHashCode(),
                                _AutoRotatePoints.GetHashCode(),
                                _CenterPoints.GetHashCode(),
                                _IncludePointsInHoles.GetHashCode(),
                                _IncludePointsOnBoundaries.GetHashCode(),
                                _MeterAiming?.GetHashCode() ?? 0,
                                _Origin?.GetHashCode() ?? 0,
                                _Direction?.GetHashCode() ?? 0,
                                _RemovePointsFromSolids.GetHashCode()
                            };

                _hashCodeCache = HashCodeCreator.Create(codes);
                return _hashCodeCache.Value;
            }
        }

        #endregion
    }
}
