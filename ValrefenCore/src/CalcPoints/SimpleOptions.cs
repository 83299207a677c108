/*
 * Holds one immutable bundle of calculation settings: region, line and point option objects, a set
 * of mask ids, a mask search distance and a name-sync flag. Each constructor routes to the
 * three-argument one. Each With method returns an altered copy made by ShallowCopyWith and leaves
 * the original untouched. Two comparisons exist: OptionsAreEquivalent checks reference identity of
 * the nested objects, while Equals compares every field through MemberwiseSingleObjectComparer.
 * GetHashCode caches its result, and copies clear that cache.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class SimpleOptions : IEquatable<SimpleOptions>
    {
        public SimpleOptions() : this(null, null, null)
        {
        }

        public SimpleOptions(RegionOptions regionOptions)
            : this(regionOptions, null, null)
        {
        }

        public SimpleOptions(LineOptions lineOptions)
            : this(null, lineOptions, null)
        {
        }

        public SimpleOptions(PointOptions pointOptions)
            : this(null, null, pointOptions)
        {
        }

        public SimpleOptions(RegionOptions regionOptions, LineOptions lineOptions)
            : this(regionOptions, lineOptions, null)
        {
        }

        /// <summary>
        /// The shorter constructors all forward here with nulls for the parts they omit.
        /// </summary>
        public SimpleOptions(
            RegionOptions? regionOptions,
            LineOptions? lineOptions,
            PointOptions? pointOptions)
        {
            // A null argument is replaced by a fresh default instance, so the three option
            // properties are non-null after construction; MaskIds is not assigned here and stays
            // null.
            _RegionOptions = regionOptions ?? new RegionOptions();
            _LineOptions = lineOptions ?? new LineOptions();
            _PointOptions = pointOptions ?? new PointOptions();
        }

        /// <summary>
        /// MemberwiseClone copies only references, so the copy shares the nested option objects and
        /// the mask set with this instance; the action then overwrites the one field being changed.
        /// </summary>
        private SimpleOptions ShallowCopyWith(Action<SimpleOptions> action)
        {
            var copy = (SimpleOptions)MemberwiseClone();
            // The cached hash belongs to the old field values, so it must be dropped before the
            // action alters the copy.
            copy._hashCodeCache = null;
            action(copy);
            return copy;
        }

        [DataMember(Name = "RegionOptions")]
        private RegionOptions _RegionOptions;

        public RegionOptions RegionOptions => _RegionOptions;

        /// <summary>
        /// The value is stored as given, with no null replacement, unlike in the constructor.
        /// </summary>
        public SimpleOptions WithRegionOptions(RegionOptions value) =>
            ShallowCopyWith(copy => { copy._RegionOptions = value; });

        [DataMember(Name = "LineOptions")]
        private LineOptions _LineOptions;

        public LineOptions LineOptions => _LineOptions;

        public SimpleOptions WithLineOptions(LineOptions value) =>
            ShallowCopyWith(copy => { copy._LineOptions = value; });

        [DataMember(Name = "PointOptions")]
        private PointOptions _PointOptions;

        public PointOptions PointOptions => _PointOptions;

        public SimpleOptions WithPointOptions(PointOptions value) =>
            ShallowCopyWith(copy => { copy._PointOptions = value; });



        [DataMember(Name = "MaskIds")]
        private HashSet<string> _MaskIds;
        public HashSet<string> MaskIds => _MaskIds;
        public SimpleOptions WithMaskIds(HashSet<String> value) =>
    ShallowCopyWith(copy => { copy._MaskIds = value; });
        /// <summary>
        /// An id containing "Category_" anywhere counts as a category, so { "A1", "Category_Walls"
        /// } yields only "A1" here.
        /// </summary>
        public IEnumerable<string> GetMaskElementIds()
        {
            return MaskIds.EmptyIfNullValrefen()
                .Where(s => !s.Contains("Category_"));

        }
        /// <summary>
        /// Every occurrence of "Category_" is removed, so "Category_Walls" yields "Walls" and
        /// "xCategory_y" yields "xy".
        /// </summary>
        public IEnumerable<string> GetMaskCategoryIds()
        {
            return MaskIds.EmptyIfNullValrefen()
                .Where(s => s.Contains("Category_"))
                .Select(x => x.Replace("Category_", ""));
        }


        /// <summary>
        /// Starts at 4 when built by a constructor.
        /// </summary>
        [DataMember(Name = "MaskSearchDistance")]
        private double _MaskSearchDistance = 4;
        public double MaskSearchDistance => _MaskSearchDistance;
        public SimpleOptions WithMaskSearchDistance(double value) =>
    ShallowCopyWith(copy => { copy._MaskSearchDistance = value; });

        [DataMember(Name = "SyncName")]
        private bool _SyncName = true;
        public bool SyncName => _SyncName;
        public SimpleOptions WithSyncName(bool value) =>
    ShallowCopyWith(copy => { copy._SyncName = value; });




        /// <summary>
        /// Nested options and MaskIds must be the very same instances, so equal-valued but separate
        /// objects give false; SyncName is not consulted.
        /// </summary>
        public static bool OptionsAreEquivalent(
            SimpleOptions a, SimpleOptions b)
        {
            if (ReferenceEquals(a, b)) { return true; }
            if (a == null || b == null) { return false; }
            if (!ReferenceEquals(a.RegionOptions, b.RegionOptions)) { return false; }
            if (!ReferenceEquals(a.LineOptions, b.LineOptions)) { return false; }
            if (!ReferenceEquals(a.PointOptions, b.PointOptions)) { return false; }
            if (!ReferenceEquals(a.MaskIds, b.MaskIds)) { return false; }
            // Doubles are compared exactly, with no tolerance.
            if (a.MaskSearchDistance != b.MaskSearchDistance) { return false; }

            return true;
        }

        #region Equality / hashing

        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other)) { return true; }
            if (other is null) { return false; }
            // A derived type is never equal to a base instance, even with matching fields.
            if (GetType() != other.GetType()) { return false; }
            return Equals((SimpleOptions)other);
        }

        /// <summary>
        /// Unlike OptionsAreEquivalent, this compares all six fields, SyncName included.
        /// </summary>
        public bool Equals(SimpleOptions other)
        {
            if (other is null) { return false; }
            var objCt = new MemberwiseSingleObjectComparer();
            if (!objCt.Equals(_RegionOptions, other._RegionOptions)) { return false; }
            if (!objCt.Equals(_LineOptions, other._LineOptions)) { return false; }
            if (!objCt.Equals(_PointOptions, other._PointOptions)) { return false; }
            if (!objCt.Equals(_MaskIds, other._MaskIds)) { return false; }
            if (!objCt.Equals(_MaskSearchDistance, other._MaskSearchDistance)) { return false; }
            if (!objCt.Equals(_SyncName, other._SyncName)) { return false; }
            return true;
        }

        /// <summary>
        /// Null means not yet computed.
        /// </summary>
        private int? _hashCodeCache;

        public override int GetHashCode()
        {
            if (_hashCodeCache != null) { return _hashCodeCache.Value; }
            // MaskIds is left out of the hash, so instances that differ only in their masks share
            // a hash code but can still be unequal.
            _hashCodeCache = HashCodeCreator.Create(
                _RegionOptions?.GetHashCode() ?? 0,
                _LineOptions?.GetHashCode() ?? 0,
                _PointOptions?.GetHashCode() ?? 0,
                _MaskSearchDistance.GetHashCode(),
                _SyncName.GetHashCode()
                );
            return _hashCodeCache.Value;
        }

        #endregion
    }
}
