/*
 * Holds the settings for projected points: id sets for targets, exclusions and masks, an optional
 * Transform3, a flag for multiple intersections, and a flag with a value for a maximum projection
 * distance. Instances act as values: each With method clones the object, clears the cached hash
 * and changes one field. Because the clone is shallow, the copy shares the original's sets and
 * transform by reference. Each id set mixes element ids with category ids marked by a Category_
 * substring, and the Get methods split the set into those two groups on demand. Equality checks
 * all seven fields memberwise, while the cached hash covers only the transform and the three
 * scalar fields.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;
using System.Collections.Immutable;
using MoreLinq;

namespace Valrefen.Core.CalcPoints
{
	[DataContract(Namespace = "")]
	[ImmutableObject(true)]
	public class ProjectedOptions : IEquatable<ProjectedOptions>
	{
		#pragma warning disable CS0649
		[DataMember(Name = "TargetIds")]
		private HashSet<string> _TargetIds ;
		[DataMember(Name = "ExculdeIds")]
		private HashSet<string> _ExcludeIds;
		[DataMember(Name = "MaskIds")]
		private HashSet<string> _MaskIds;
		[DataMember(Name = "Transform")]
		private Transform3 _Transform;
		[DataMember(Name = "MultipleIntersectionsEnabled")]
		private bool _MultipleIntersectionsEnabled;
		[DataMember(Name = "ApplyMaximumProjectionDistance")]
		private bool _ApplyMaximumProjectionDistance;
		[DataMember(Name = "MaximumProjectionDistance")]
		private double _MaximumProjectionDistance;
		#pragma warning restore CS0649

		/// <summary>
		/// Filled on the first GetHashCode call. ShallowCopyWith clears it on every copy so that
		/// the changed field is hashed anew.
		/// </summary>
		private int? _hashCodeCache;

		#region Construction

		/// <summary>
		/// Defaults are empty sets, no transform, both flags off, and a stored distance of 0.
		/// </summary>
		public ProjectedOptions() : this(new HashSet<string>(), new HashSet<string>(), new HashSet<string>(), null, false, false, 0)
		{
		}

		/// <summary>
		/// The sets are stored by reference, not copied, so later changes to a set the caller
		/// passed in show through TargetIds and the related properties.
		/// </summary>
		public ProjectedOptions(HashSet<string> targetIds, HashSet<string> excludedIds, HashSet<string> maskingIds, Transform3 transform, bool allowMultipleIntersections,
			bool applyMaximumProjectionDistance, double maximumProjectionDistance)
		{
			this._TargetIds = targetIds;
            this._ExcludeIds = excludedIds;
            this._MaskIds = maskingIds;
            this._Transform = transform;
            this._MultipleIntersectionsEnabled = allowMultipleIntersections;
			this._ApplyMaximumProjectionDistance = applyMaximumProjectionDistance;
			this._MaximumProjectionDistance = maximumProjectionDistance;
		}

		/// <summary>
		/// Unlike the other types' copy helpers this one is public, so callers can build copies
		/// with their own changes. The action runs on the clone after the hash cache is cleared.
		/// </summary>
		public ProjectedOptions ShallowCopyWith(Action<ProjectedOptions> action)
		{
			var copy = (ProjectedOptions)this.MemberwiseClone();
			copy._hashCodeCache = null;
			action(copy);

			return copy;
		}

		#endregion


		#region Properties

		public HashSet<string> TargetIds => this._TargetIds;
        /// <summary>
        /// Each With method replaces a whole set; it never adds to or removes from the current one.
        /// </summary>
        public ProjectedOptions WithTargetIds(HashSet<string> value) => ShallowCopyWith(copy => copy._TargetIds = value);

        public HashSet<string> ExcludeIds => this._ExcludeIds;
        public ProjectedOptions WithExcludeIds(HashSet<string> value) => ShallowCopyWith(copy => copy._ExcludeIds = value);

        public HashSet<string> MaskIds => this._MaskIds;
        public ProjectedOptions WithMaskIds(HashSet<string> value) => ShallowCopyWith(copy => copy._MaskIds = value);


        public Transform3 Transform => this._Transform;
        public ProjectedOptions WithTransform(Transform3 value) => ShallowCopyWith(copy => copy._Transform = value);

        public bool MultipleIntersectionsEnabled => this._MultipleIntersectionsEnabled;
        public ProjectedOptions WithMultipleIntersectionsEnabled(bool value) => ShallowCopyWith(copy => copy._MultipleIntersectionsEnabled = value);

        public bool ApplyMaximumProjectionDistance => this._ApplyMaximumProjectionDistance;
        public ProjectedOptions WithApplyMaximumProjectionDistance(bool value) => ShallowCopyWith(copy => copy._ApplyMaximumProjectionDistance = value);

        public double MaximumProjectionDistance => this._MaximumProjectionDistance;
        public ProjectedOptions WithMaximumProjectionDistance(double value) => ShallowCopyWith(copy => copy._MaximumProjectionDistance = value);

        #endregion

        #region Methods
        public IEnumerable<string> GetTargetElementIds()
        {
            // Results are lazy, so they reflect the set's contents at enumeration time, not at
            // call time.
            return this.TargetIds.EmptyIfNullValrefen().Where(s => !s.Contains("Category_"));
        }

        public IEnumerable<string> GetTargetCategoryIds()
        {
            // Example: {"Category_Walls", "A12"} yields "Walls" here and "A12" from
            // GetTargetElementIds. Contains finds the marker anywhere in an id, and Replace strips
            // every occurrence, so "xCategory_y" becomes "xy".
            return this.TargetIds.EmptyIfNullValrefen().Where(s => s.Contains("Category_")).Select(x => x.Replace("Category_", ""));
        }

        public IEnumerable<string> GetExcludeElementIds()
        {
            return this.ExcludeIds.EmptyIfNullValrefen().Where(s => !s.Contains("Category_"));
        }

        public IEnumerable<string> GetExcludeCategoryIds()
        {
            // Splits the exclusion set by the same marker rule as the target methods.
            return this.ExcludeIds.EmptyIfNullValrefen().Where(s => s.Contains("Category_")).Select(x => x.Replace("Category_", ""));
        }

        public IEnumerable<string> GetMaskElementIds()
        {
            return this.MaskIds.EmptyIfNullValrefen().Where(s => !s.Contains("Category_"));
        }

        public IEnumerable<string> GetMaskCategoryIds()
        {
            // Splits the mask set by the same marker rule; a single id never appears in both the
            // element and the category result.
            return this.MaskIds.EmptyIfNullValrefen().Where(s => s.Contains("Category_")).Select(x => x.Replace("Category_", ""));
        }




        #endregion

        #region IEquatable

        public override bool Equals(object other)
		{
			if (ReferenceEquals(this, other)) { return true; }
			if (other == null) { return false; }
			// Requires the same runtime type, so an instance of a subclass never equals an
			// instance of this class.
			if (this.GetType() != other.GetType()) { return false; }
			return this.Equals((ProjectedOptions)other);
		}

		public bool Equals(ProjectedOptions other)
		{
			if (other == null) { return false; }

			var mc = new MemberwiseSingleObjectComparer();

			// The fields are compared in declaration order, and the method returns false at the
			// first field that differs.
			if (!mc.Equals(this._TargetIds, other._TargetIds)) { return false; }
			if (!mc.Equals(this._ExcludeIds, other._ExcludeIds)) { return false; }
			if (!mc.Equals(this._MaskIds, other._MaskIds)) { return false; }
			if (!mc.Equals(this._Transform, other._Transform)) { return false; }
			if (!mc.Equals(this._MultipleIntersectionsEnabled, other._MultipleIntersectionsEnabled)) { return false; }
			if (!mc.Equals(this._ApplyMaximumProjectionDistance, other._ApplyMaximumProjectionDistance)) { return false; }
			if (!mc.Equals(this._MaximumProjectionDistance, other._MaximumProjectionDistance)) { return false; }

			return true;
		}

		public override int GetHashCode()
		{
			if (this._hashCodeCache.HasValue)
			{
				return this._hashCodeCache.Value;
			}

			// The id sets are left out of the hash, so options that differ only in their sets
			// share a hash and Equals tells them apart. Equal options still hash equally, because
			// every field used here is also compared in Equals.
			this._hashCodeCache = HashCodeCreator.Create
			(
				this._Transform?.GetHashCode() ?? 0,
				this._MultipleIntersectionsEnabled.GetHashCode(),
				this._ApplyMaximumProjectionDistance.GetHashCode(),
				this._MaximumProjectionDistance.GetHashCode()
			);

			return this._hashCodeCache.Value;
		}

		#endregion
	}
}
