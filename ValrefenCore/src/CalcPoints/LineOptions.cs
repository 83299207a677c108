/*
 * Holds immutable, DataContract-serializable settings for generating points along lines, and maps
 * meter aiming modes to broader categories. Every public constructor chains down to one private
 * constructor that fills in defaults for null arguments. Each With method returns an altered clone
 * and leaves the original untouched. Equals compares all eight settings. GetHashCode combines six
 * of them and caches the result per instance. MeterAimingModeExtensions classifies a
 * MeterAimingMode as fixed-direction and maps it to a MeterAiming category.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using Valrefen.Core;

namespace Valrefen.Core.CalcPoints {
    /// <summary>
    /// Defines the options to use when generating points along a line
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class LineOptions: IEquatable<LineOptions> {
        #region Enumerated Constants
        #endregion

        #region Member Variables
        /// <summary>
        /// Spacing between generated points. The parameterless constructor gives 2.0. The
        /// specified-values constructors give 0, or the approximatePointSpacing argument when one
        /// is passed.
        /// </summary>
        [DataMember(Name = "PointSpacing")]
        private double _PointSpacing;

        [DataMember(Name = "CenterPointsWithinSegments")]
        private bool _CenterPointsWithinSegments;

        [DataMember(Name = "IncludePointsOnOffsetLinesOnly")]
        private bool _IncludePointsOnOffsetLinesOnly;

        /// <summary>
        /// Serialized under the name "Offsets" rather than the field's name, so renaming the field
        /// does not change the serialized form.
        /// </summary>
        [DataMember(Name = "Offsets")]
        private ImmutableArray<Vector2> _LineOffsets;

        [DataMember(Name = "SpecifiedValues")]
        private ImmutableArray<double> _SpecifiedValues;

        [DataMember(Name = "SpecifiedValuesMode")]
        private LineEvaluationMode _SpecifiedValuesMode;

        [DataMember(Name = "MeterAiming")]
        private MeterAimingOptions _MeterAiming;

        /// <summary>
        /// Every public constructor passes false here, so a true value can only come from
        /// WithRemovePointsFromSolids or from deserialized data.
        /// </summary>
        [DataMember(Name = "RemovePointsFromSolids")]
        private bool _RemovePointsFromSolids;

        /// <summary>
        /// Assign Null when options set to ensure recalculation
        /// </summary>
        private int? _hashCodeCache = null;
        #endregion

        #region Constructors
        /// <summary>
        /// Creates an instance with default PointSpacing.
        /// </summary>
        public LineOptions(): this(2.0) { }

        /// <summary>
        /// Create an instance with specified PointSpacing
        /// </summary>
        /// <param name="pointSpacing"></param>
        public LineOptions(double pointSpacing): this(pointSpacing, false, null) { }

        /// <summary>
        /// Create an instance with specified PointSpacing and CenterPointsWithinSegments.
        /// </summary>
        /// <param name="pointSpacing"></param>
        /// <param name="centerPointsWithinSegments"></param>
        public LineOptions(double pointSpacing, bool centerPointsWithinSegments, MeterAimingOptions meterAiming): this(pointSpacing, centerPointsWithinSegments, meterAiming, false, null) { }

        /// <summary>
        /// Create an instance with specified PointSpacing and CenterPointsWithinSegments.
        /// </summary>
        /// <param name="pointSpacing"></param>
        /// <param name="centerPointsWithinSegments"></param>
        public LineOptions(double pointSpacing, bool centerPointsWithinSegments, MeterAimingOptions meterAiming, bool includePointsOnOffsetLinesOnly, IEnumerable<Vector2> lineOffsets): this(pointSpacing, centerPointsWithinSegments, meterAiming, includePointsOnOffsetLinesOnly, lineOffsets, null, LineEvaluationMode.None, false) { }

        /// <param name="specifiedValues">Distances along the line for which to generate points</param>
        /// <param name="approximatePointSpacing">Spacing between lines generated</param>
        /// <remarks>The <paramref name="approximatePointSpacing"/> is used to guide the generation of splitting points when <see cref="LineEvaluationMode.NearestToSpecifiedValues"/> is used</remarks>
        public LineOptions(IEnumerable<double> specifiedValues, LineEvaluationMode specifiedValuesMode, MeterAimingOptions meterAiming, double approximatePointSpacing): this(approximatePointSpacing, false, meterAiming, false, null, specifiedValues, specifiedValuesMode, false) { }

        /// <param name="specifiedValues">Distances along the line for which to generate points</param>
        public LineOptions(IEnumerable<double> specifiedValues, LineEvaluationMode specifiedValuesMode, MeterAimingOptions meterAiming): this(0, false, meterAiming, false, null, specifiedValues, specifiedValuesMode, false) { }

        /// <param name="specifiedValues">Distances along the line for which to generate points</param>
        public LineOptions(IEnumerable<double> specifiedValues, LineEvaluationMode specifiedValuesMode, MeterAimingOptions meterAiming, bool includePointsOnOffsetLinesOnly, IEnumerable<Vector2> lineOffsets): this(0.0, false, meterAiming, includePointsOnOffsetLinesOnly, lineOffsets, specifiedValues, specifiedValuesMode, false) { }

        /// <summary>
        /// All public constructors end here. For example, new LineOptions() goes to this(2.0), then
        /// to (2.0, false, null), then to (2.0, false, null, false, null), and finally here with
        /// specifiedValues null, mode None and removePointsFromSolids false. That instance gets
        /// default aiming, empty offsets and empty specified values.
        /// </summary>
        private LineOptions(double pointSpacing, bool centerPointsWithinSegments, MeterAimingOptions meterAiming, bool includePointsOnOffsetLinesOnly, IEnumerable<Vector2> lineOffsets, IEnumerable<double> specifiedValues, LineEvaluationMode specifiedValuesMode, bool removePointsFromSolids) {
            _PointSpacing = pointSpacing;
            _CenterPointsWithinSegments = centerPointsWithinSegments;
            _IncludePointsOnOffsetLinesOnly = includePointsOnOffsetLinesOnly;
            // A null meterAiming is replaced with PerpendicularToLineAbove aiming, so constructed
            // instances never hold a null aiming object.
            _MeterAiming = meterAiming ?? new MeterAimingOptions(MeterAimingMode.PerpendicularToLineAbove);
            // ToImmutableArray enumerates and copies the caller's sequence. Later changes to that
            // sequence therefore cannot alter these options, and null becomes an empty array.
            _LineOffsets = (lineOffsets ?? Enumerable.Empty<Vector2>()).ToImmutableArray();
            _SpecifiedValues = (specifiedValues ?? Enumerable.Empty<double>()).ToImmutableArray();
            _SpecifiedValuesMode = specifiedValuesMode;
            _RemovePointsFromSolids = removePointsFromSolids;
        }

        /// <summary>
        /// MemberwiseClone copies every field, including the cached hash. Reference fields such as
        /// _MeterAiming are shared between the original and the copy. The action mutates only the
        /// new instance before it is returned, which keeps the class observably immutable.
        /// </summary>
        private LineOptions ShallowCopyWith(Action<LineOptions> action) {
            LineOptions r = (LineOptions)this.MemberwiseClone();
            // Without this reset, the copy would return the hash computed for the original's field
            // values after the action changed them.
            r._hashCodeCache = null;
            action(r);
            return r;
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Get PointSpacing
        /// </summary>
        public double PointSpacing { get { return _PointSpacing; } }

        /// <summary>
        /// Create a copy of this instance with a new PointSpacing.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public LineOptions WithPointSpacing(double value) {
            // For example, new LineOptions().WithPointSpacing(5.0) yields spacing 5.0 with every
            // other setting unchanged, while the original keeps 2.0.
            return ShallowCopyWith((copy) => { copy._PointSpacing = value; });
        }

        /// <summary>
        /// Is the spacing from the ends to a point set by setting CenterPointsWithinSegments
        /// </summary>
        public bool CenterPointsWithinSegments { get { return _CenterPointsWithinSegments; } }

        /// <summary>
        /// Create a copy of this instance with a new new centerPointsWithinSegments for
        /// SpacingApproach.Approximate.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public LineOptions WithCenterPointsWithinSegments(bool value) {
            return ShallowCopyWith((copy) => { copy._CenterPointsWithinSegments = value; });
        }

        public bool IncludePointsOnOffsetLinesOnly { get { return _IncludePointsOnOffsetLinesOnly; } }

        public LineOptions WithIncludePointsOnOffsetLinesOnly(bool value) {
            return ShallowCopyWith((copy) => { copy._IncludePointsOnOffsetLinesOnly = value; });
        }

        public ImmutableArray<Vector2> LineOffsets { get { return _LineOffsets; } }

        /// <summary>
        /// Unlike the constructor, this applies no normalization, so the array is stored exactly as
        /// passed.
        /// </summary>
        public LineOptions WithLineOffsets(ImmutableArray<Vector2> value) {
            return ShallowCopyWith((copy) => { copy._LineOffsets = value; });
        }

        /// <summary>
        /// The outer loop runs over offsets, so results are grouped by offset. For example, 2
        /// offsets and 3 lines give up to 6 lines: three for the first offset, then three for the
        /// second. Enumeration is deferred and walks lines once per offset, so lines must be
        /// re-enumerable. Empty offsets yield an empty sequence, and all results pass through
        /// WhereNotNullValrefen.
        /// </summary>
        public IEnumerable<LineString3> CreateOffsetLines(IEnumerable<LineString3> lines) {
            return LineOffsets.SelectMany(o => lines.Select(l=>l.BufferHorizontalTranslateVertical(o))).WhereNotNullValrefen();
        }

        public ImmutableArray<double> SpecifiedValues { get { return _SpecifiedValues; } }

        public LineOptions WithSpecifiedValues(ImmutableArray<double> value) {
            return ShallowCopyWith((copy) => { copy._SpecifiedValues = value; });
        }

        public LineEvaluationMode SpecifiedValuesMode { get { return _SpecifiedValuesMode; } }

        public LineOptions WithSpecifiedValuesMode(LineEvaluationMode value) {
            return ShallowCopyWith((copy) => { copy._SpecifiedValuesMode = value; });
        }
        public MeterAimingOptions MeterAiming { get { return _MeterAiming; } }

        /// <summary>
        /// Unlike the constructors, this stores null as given. GetHashCode allows for that by
        /// hashing a null aiming object as 0.
        /// </summary>
        public LineOptions WithMeterAiming(MeterAimingOptions value) {
            return ShallowCopyWith((copy) => { copy._MeterAiming = value; });
        }

        public bool RemovePointsFromSolids { get { return _RemovePointsFromSolids; } }

        public LineOptions WithRemovePointsFromSolids(bool value) {
            return ShallowCopyWith((copy) => { copy._RemovePointsFromSolids = value; });
        }

        #endregion

        #region Public Methods
        /// <summary>
        /// With object-typed operands, == is a reference comparison, so identical instances return
        /// early. The exact type check means a derived instance never equals a base LineOptions.
        /// </summary>
        public override bool Equals(object other) {
            if(this == other) { return true; }
            if(other == null) { return false; }

            if(this.GetType() != other.GetType()) { return false; }

            return Equals((LineOptions)other);
        }

        /// <summary>
        /// LineOptions does not overload ==, so this null test is by reference. Fields are compared
        /// one by one with a new comparer per call, and the method stops at the first mismatch.
        /// </summary>
        public bool Equals(LineOptions other) {
            if(other==null) { return false; }
            MemberwiseSingleObjectComparer comparer = new MemberwiseSingleObjectComparer();
            if(!comparer.Equals(_PointSpacing, other._PointSpacing)) { return false; }
            if(!comparer.Equals(_CenterPointsWithinSegments, other._CenterPointsWithinSegments)) { return false; }
            if(!comparer.Equals(_IncludePointsOnOffsetLinesOnly, other._IncludePointsOnOffsetLinesOnly)) { return false; }
            if(!comparer.Equals(_LineOffsets, other._LineOffsets)) { return false; }
            if(!comparer.Equals(_SpecifiedValues, other._SpecifiedValues)) { return false; }
            if(!comparer.Equals(_SpecifiedValuesMode, other._SpecifiedValuesMode)) { return false; }
            if(!comparer.Equals(_MeterAiming, other._MeterAiming)) { return false; }
            if(!comparer.Equals(_RemovePointsFromSolids, other._RemovePointsFromSolids)) { return false; }
            return true;
        }

        /// <summary>
        /// The hash is computed once and cached. This is consistent because the fields of a new
        /// instance are set only inside ShallowCopyWith or a constructor, before any caller can
        /// hash it.
        /// </summary>
        public override int GetHashCode() {
            if(_hashCodeCache != null) { return (int)_hashCodeCache; }
            // Line offsets and specified values are left out of the hash. Options differing only
            // in those share a hash code but still compare unequal through Equals.
            _hashCodeCache = HashCodeCreator.Create(_PointSpacing.GetHashCode()
                                                  , _CenterPointsWithinSegments.GetHashCode()
                                                  , _IncludePointsOnOffsetLinesOnly.GetHashCode()
                                                  , _SpecifiedValuesMode.GetHashCode()
                                                  , _MeterAiming?.GetHashCode()??0
                                                  , _RemovePointsFromSolids.GetHashCode()
                                                  );
            return (int)_hashCodeCache;
        }
        #endregion

        #region Private Methods

        #endregion

        #region Nested Types

        #endregion
    }

    /// <summary>
    /// Extension methods that classify MeterAimingMode values. The two methods keep separate case
    /// lists, so a new mode must be added to each of them.
    /// </summary>
    public static class MeterAimingModeExtensions
    {
        /// <summary>
        /// Returns true only for Directional, HorizontalUp, HorizontalDown and the four Vertical
        /// compass modes. Every other mode, including Normal and NormalReverse, returns false.
        /// </summary>
        public static bool IsDirectionalFixed(this MeterAimingMode value) {
            switch (value) {
                case MeterAimingMode.Directional:
                case MeterAimingMode.HorizontalUp:
                case MeterAimingMode.HorizontalDown:
                case MeterAimingMode.VerticalNorth:
                case MeterAimingMode.VerticalEast:
                case MeterAimingMode.VerticalSouth:
                case MeterAimingMode.VerticalWest:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Maps each mode to one of four MeterAiming categories. For example,
        /// PerpendicularToLineAbove, the default aiming used by LineOptions, maps to Variable.
        /// </summary>
        public static MeterAiming ToSeriesAiming(this MeterAimingMode value){
            switch(value){
                case MeterAimingMode.Directional:
                case MeterAimingMode.HorizontalUp:
                case MeterAimingMode.HorizontalDown:
                case MeterAimingMode.VerticalNorth:
                case MeterAimingMode.VerticalEast:
                case MeterAimingMode.VerticalSouth:
                case MeterAimingMode.VerticalWest:
                // Normal and NormalReverse are grouped with the fixed-direction modes as Uniform,
                // even though IsDirectionalFixed returns false for them.
                case MeterAimingMode
                    .Normal:
                case MeterAimingMode
                    .NormalReverse:
                    return MeterAiming.Uniform;
                // Modes that reference the line or topology, together with Specified, map to
                // Variable.
                case MeterAimingMode
                    .AlongLine:
                case MeterAimingMode
                    .AlongLineReverse:
                case MeterAimingMode.VerticalAlongLine:
                case MeterAimingMode.VerticalAlongLineReverse:
                case MeterAimingMode
                    .PerpendicularToLineLeft:
                case MeterAimingMode
                    .PerpendicularToLineRight:
                case MeterAimingMode
                    .PerpendicularToLineAbove:
                case MeterAimingMode
                    .PerpendicularToLineBelow:
                case MeterAimingMode.Topological:
                case MeterAimingMode
                    .Specified:
                    return MeterAiming.Variable;
                // AtPoint is the only mode mapped to its own category.
                case MeterAimingMode
                    .AtPoint:
                    return MeterAiming.AtPoint;
                // None, and any value not listed above, falls through to None instead of throwing.
                case MeterAimingMode
                    .None:
                default:
                    return MeterAiming.None;
            }
        }
    }
}
