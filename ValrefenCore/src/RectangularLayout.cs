/*
 * Computes how many items fit in a rectangular area, how far apart they are and where the first
 * one starts, as an immutable value serialized by data contract. Each With method clones the
 * object, sets one input and clears every cached result. Final runs Calculate on first read: it
 * settles a target count and sizes, caps the count by what fits, then derives spacing and start
 * offset, optionally snapping to a grid whose origin ModifiedGridOrigin can center. The variance
 * and coverage properties score that result against the area. Equality and hashing include Final,
 * so they trigger the calculation.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core {
	[DataContract(Namespace = "")]
	[ImmutableObject(true)]
	public class RectangularLayout : IEquatable<RectangularLayout> {
		// ReSharper disable InconsistentNaming
		[DataMember(Name = "Size")]
		private Vector2 _Size;
		[DataMember(Name = "ItemSize")]
		private Vector2 _ItemSize;
		[DataMember(Name = "ApplyGrid")]
		private bool _ApplyGrid;
		[DataMember(Name = "CenterGrid")]
		private bool _CenterGrid;
		[DataMember(Name = "GridSize")]
		private Vector2 _GridSize;
		[DataMember(Name = "GridOffset")]
		private Vector2 _GridOffset;
		[DataMember(Name = "GridOrigin")]
		private Vector2 _GridOrigin;
		[DataMember(Name = "ContinuousX")]
		private bool _ContinuousX;
		[DataMember(Name = "ContinuousY")]
		private bool _ContinuousY;
		[DataMember(Name = "DesiredItemCount")]
		private double _DesiredItemCount;
		[DataMember(Name = "Criterion")]
		private CriterionMode _Criterion;
		[DataMember(Name = "Initial")]
		private RectangularLayoutInfo _Initial;
		[DataMember(Name = "Final")]
		private RectangularLayoutInfo _Final;

		/// <summary>
		/// Cached results, not serialized, reset by ShallowCopyWith.
		/// </summary>
		private Vector2 _ModifiedGridOrigin;
		private double? _ValidatedItemCount;
		// ReSharper restore InconsistentNaming

		public RectangularLayout() : this(null, null, false, true, null, null, null, false, false, 0, CriterionMode.Target, null) { }

		/// <summary>
		/// Replaces non-positive item sizes so that minimum spacing cannot be zero, which would
		/// divide by zero in CalculateMaximumItems.
		/// </summary>
		private readonly double MinimumItemSize = Math.Pow(10, -6);
		/// <summary>
		/// Null vectors become Vector2.Origin and a null initial info becomes a new
		/// RectangularLayoutInfo, so later steps can read their components directly.
		/// </summary>
		public RectangularLayout(Vector2 size, Vector2 itemSize, bool applyGrid, bool centerGrid, Vector2 gridSize, Vector2 gridOffset, Vector2 gridOrigin, bool continuousX, bool continuousY, double desiredItemCount, CriterionMode criterion, RectangularLayoutInfo initial) {
			this._Size = size ?? Vector2.Origin;
			this._ItemSize = itemSize ?? Vector2.Origin;
			this._ApplyGrid = applyGrid;
			this._CenterGrid = centerGrid;
			this._GridSize = gridSize ?? Vector2.Origin;
			this._GridOffset = gridOffset ?? Vector2.Origin;
			this._GridOrigin = gridOrigin ?? Vector2.Origin;
			this._ContinuousX = continuousX;
			this._ContinuousY = continuousY;
			this._DesiredItemCount = desiredItemCount;
			this._Criterion = criterion;
			this._Initial = initial ?? new RectangularLayoutInfo();
		}

		/// <summary>
		/// Caches are cleared after the action because MemberwiseClone copies results computed from
		/// the old inputs. Reference fields such as _Initial are shared with the original.
		/// </summary>
		private RectangularLayout ShallowCopyWith(Action<RectangularLayout> action) {
			var copy = (RectangularLayout)this.MemberwiseClone();
			action(copy);
			copy._Final = null;
			copy._ModifiedGridOrigin = null;
			copy._ValidatedItemCount = null;
			copy._hashCodeCache = null;
			return copy;
		}

		public Vector2 Size => this._Size;
		public RectangularLayout WithSize(Vector2 value) => this.ShallowCopyWith(copy => copy._Size = value);

		public Vector2 ItemSize => this._ItemSize;
		public RectangularLayout WithItemSize(Vector2 value) => this.ShallowCopyWith(copy => copy._ItemSize = value);

		public bool ApplyGrid => this._ApplyGrid;
		public RectangularLayout WithApplyGrid(bool value) => this.ShallowCopyWith(copy => copy._ApplyGrid = value);

		public bool CenterGrid => this._CenterGrid;
		public RectangularLayout WithCenterGrid(bool value) => this.ShallowCopyWith(copy => copy._CenterGrid = value);

		public Vector2 GridSize => this._GridSize;
		public RectangularLayout WithGridSize(Vector2 value) => this.ShallowCopyWith(copy => copy._GridSize = value);

		public Vector2 GridOffset => this._GridOffset;
		public RectangularLayout WithGridOffset(Vector2 value) => this.ShallowCopyWith(copy => copy._GridOffset = value);

		public Vector2 GridOrigin => this._GridOrigin;
		public RectangularLayout WithGridOrigin(Vector2 value) => this.ShallowCopyWith(copy => copy._GridOrigin = value);

		public bool ContinuousX => this._ContinuousX;
		public RectangularLayout WithContinuousX(bool value) => this.ShallowCopyWith(copy => copy._ContinuousX = value);

		public bool ContinuousY => this._ContinuousY;
		public RectangularLayout WithContinuousY(bool value) => this.ShallowCopyWith(copy => copy._ContinuousY = value);

		public double DesiredItemCount => this._DesiredItemCount;
		public RectangularLayout WithDesiredItemCount(double value) => this.ShallowCopyWith(copy => copy._DesiredItemCount = value);

		public CriterionMode Criterion => this._Criterion;
		public RectangularLayout WithCriterion(CriterionMode value) => this.ShallowCopyWith(copy => copy._Criterion = value);

		public RectangularLayoutInfo Initial => this._Initial;
		public RectangularLayout WithInitial(RectangularLayoutInfo value) => this.ShallowCopyWith(copy => copy._Initial = value);

		public RectangularLayoutInfo Final => this._Final ?? (this._Final = this.Calculate());
		public double FinalAreaAspectRatioVariance {
			get {
				// Coverage spans from the first item's start to the last item's far edge. Example:
				// 3 by 2 items, spacing 30 by 40 and item size 10 by 10 give 70 by 50.
				var totalCoverage = (this.Final.Count - 1) * this.Final.Spacing + this.ItemSize;
				var sizeAspectRatio = (this.Size.X / this.Size.Y).FiniteNumber();
				var finalAspectRatio = (totalCoverage.X / totalCoverage.Y).FiniteNumber();
				// Relative difference of two aspect ratios. Example: area 200 by 100 (ratio 2)
				// against coverage 150 by 100 (ratio 1.5) gives 0.5 / 3.5, about 0.14. A result of
				// 0 means the same shape.
				var variance = Math.Abs((sizeAspectRatio - finalAspectRatio) / (sizeAspectRatio + finalAspectRatio));
				// A non-finite result falls back to the ratio of item counts.
				return !variance.IsFiniteNumber()
					? this.FinalAreaAspectRatioVarianceSimple
					: variance;
			}
		}

		private double FinalAreaAspectRatioVarianceSimple {
			get {
				var sizeAspectRatio = (this.Size.X / this.Size.Y).FiniteNumber();
				var finalAspectRatio = (this.Final.Count.X / this.Final.Count.Y).FiniteNumber();
				return Math.Abs((sizeAspectRatio - finalAspectRatio) / (sizeAspectRatio + finalAspectRatio));
			}
		}
		public double FinalCoverageArea {
			get {
				var totalCoverage = (this.Final.Count - 1) * this.Final.Spacing + this.ItemSize;
				return totalCoverage.X * totalCoverage.Y;
			}
		}

		public double FinalItemAspectRatioVariance {
			get {
				// ReSharper disable once UnusedVariable
				var totalCoverage = (this.Final.Count - 1) * this.Final.Spacing + this.ItemSize;
				var sizeAspectRatio = (this.Size.X / this.Size.Y).FiniteNumber();
				var finalAspectRatio = (this.Final.Count.X / this.Final.Count.Y).FiniteNumber();
				return Math.Abs((sizeAspectRatio - finalAspectRatio) / (sizeAspectRatio + finalAspectRatio)).FiniteNumber();
			}
		}

		public Vector2 ModifiedGridOrigin => this._ModifiedGridOrigin ?? (this._ModifiedGridOrigin = this.CalculateModifiedGridOrigin());

		private Vector2 CalculateModifiedGridOrigin() {
			// GridOffset always shifts the origin; centering adds a further shift.
			var gridOrigin = this.GridOrigin + this.GridOffset;
			if (this.CenterGrid && this.GridSize.X > 0 && this.GridSize.Y > 0) {
				var modGridOrigin = this.GridOrigin.AbsoluteValue();
				var modSize = (this.GridOrigin - this.Size).AbsoluteValue();
				var remainingStartSpacing = new Vector2(modGridOrigin.X % this.GridSize.X, modGridOrigin.Y % this.GridSize.Y);
				var remainingEndSpacing = new Vector2(modSize.X % this.GridSize.X, modSize.Y % this.GridSize.Y);
				// Splits the partial cells evenly between both ends. Example: origin 0, size 105,
				// grid 10 gives a start remainder of 0 and an end remainder of 5, so the shift is
				// 2.5.
				var offset = (remainingEndSpacing - remainingStartSpacing) / 2;
				gridOrigin += offset;
			}
			return gridOrigin;
		}

		public double ValidatedItemCount => this._ValidatedItemCount ?? (this._ValidatedItemCount = this.ValidateItemCount()).Value;

		/// <summary>
		/// A non-positive desired count falls back to the product of the initial counts. Failing
		/// that, if both initial spacings are positive, double.MaxValue asks for as many items as
		/// fit, which RefineCount later caps. Otherwise the non-positive value is returned and
		/// Calculate yields an empty info.
		/// </summary>
		public double ValidateItemCount() {
			if (this.DesiredItemCount <= 0) {
				if (this.Initial.Count.X > 0 && this.Initial.Count.Y > 0) {
					return this.Initial.Count.X * this.Initial.Count.Y;
				}
				if (this.Initial.Spacing.X > 0 && this.Initial.Spacing.Y > 0) {
					return double.MaxValue;
				}
			}
			return this.DesiredItemCount;
		}

		/// <summary>
		/// Steps feed each other in order: spacing sets the minimum spacing, which bounds how many
		/// items fit. The count is then derived and capped, and only then are spacing and start
		/// offset finalized. An axis with no room, or a zero count, returns early with the spacing
		/// so far.
		/// </summary>
		private RectangularLayoutInfo Calculate() {
			if (this.ValidatedItemCount <= 0) {
				return new RectangularLayoutInfo();
			}

			// The grid is used only when requested and both of its dimensions are positive.
			var applyGrid = this.ApplyGrid && this.GridSize.X > 0 && this.GridSize.Y > 0;
			var (gridSize, _) = Vector2.CalculateExtents(this.GridSize, this.Size);
			var itemSize = this.CalculateItemSize();
			var count = this.Initial.Count;

			var spacing = this.CalculateInitialSpacing(applyGrid, gridSize);
			var startSpacing = this.Initial.StartSpacing;
			var minSpacing = CalculateMinumumSpacing(itemSize, spacing, gridSize, applyGrid);
			var maxQuantity = this.CalculateMaximumItems(minSpacing, startSpacing);
			if (maxQuantity.X == 0 || maxQuantity.Y == 0) {
				return new RectangularLayoutInfo(count, spacing, startSpacing);
			}
			count = this.CalculateCount(count);
			if (count.X == 0 || count.Y == 0) {
				return new RectangularLayoutInfo(count, spacing, startSpacing);
			}
			count = this.RefineCount(maxQuantity, count);
			spacing = this.CalculateSpacing(itemSize, minSpacing, maxQuantity, count, spacing);
			startSpacing = this.CalculateStartSpacing(count, spacing, startSpacing);
			spacing = ValidateSpacing(count, spacing);
			startSpacing = this.CalculateCeilngGridStartSpacing(applyGrid, this.CenterGrid, gridSize, count, spacing, startSpacing);

			return new RectangularLayoutInfo(count, spacing, startSpacing);
		}

		private Vector2 CalculateInitialSpacing(bool applyGrid, Vector2 gridSize) {
			// A zero initial spacing takes the grid size when the grid applies; non-zero values
			// are kept.
			var x = applyGrid && this.Initial.Spacing.X == 0 ? gridSize.X : this.Initial.Spacing.X;
			var y = applyGrid && this.Initial.Spacing.Y == 0 ? gridSize.Y : this.Initial.Spacing.Y;
			// ContinuousX spaces rows exactly one item height apart, and ContinuousY spaces
			// columns one item width apart. CalculateSpacing then leaves these axes unstretched.
			if (this.ContinuousX && this.Initial.Spacing.Y == 0) {
				y = this.ItemSize.Y;
			}
			if (this.ContinuousY && this.Initial.Spacing.X == 0) {
				x = this.ItemSize.X;
			}

			return new Vector2(x, y);
		}

		private Vector2 CalculateItemSize() {
			var x = this.ItemSize.X <= 0 ? this.MinimumItemSize : this.ItemSize.X;
			var y = this.ItemSize.Y <= 0 ? this.MinimumItemSize : this.ItemSize.Y;
			return new Vector2(x, y);
		}

		private static Vector2 CalculateMinumumSpacing(Vector2 itemSize, Vector2 spacing, Vector2 gridSize, bool applyGrid) {
			// Spacing is never below the item size, and never below the grid cell when the grid
			// applies.
			var x = Math.Max(itemSize.X, spacing.X);
			var y = Math.Max(itemSize.Y, spacing.Y);
			if (applyGrid) {
				x = Math.Max(x, gridSize.X);
				y = Math.Max(y, gridSize.Y);
			}
			return new Vector2(x, y);
		}

		private Vector2 CalculateMaximumItems(Vector2 minSpacing, Vector2 startSpacing) {
			// Example: width 100, start 0 and minimum spacing 30 give floor(3.33) = 3 columns.
			var x = Math.Floor((this.Size.X - startSpacing.X) / minSpacing.X);
			var y = Math.Floor((this.Size.Y - startSpacing.Y) / minSpacing.Y);
			return new Vector2(x, y);
		}

		/// <summary>
		/// Axes fixed by Initial are kept. If neither axis is fixed, the shorter axis comes from
		/// the aspect ratio and the other is rounded to meet the target. Example: area 200 by 100
		/// with 50 items gives aspect 2, rows round(sqrt(25)) = 5 and columns 50 / 5 = 10.
		/// </summary>
		private Vector2 CalculateCount(Vector2 count) {
			if (this.Initial.Count.X > 0 && this.Initial.Count.Y > 0) {
				return count;
			}
			if (this.Initial.Count.X > 0) {
				return RoundCountY(this.Initial.Count, this.ValidatedItemCount, this.Criterion);
			}
			if (this.Initial.Count.Y > 0) {
				return RoundCountX(this.Initial.Count, this.ValidatedItemCount, this.Criterion);
			}
			var aspectRatio = this.Size.X / this.Size.Y;
			if (aspectRatio >= 1) {
				var y = Math.Max(Math.Round(Math.Sqrt(this.ValidatedItemCount / aspectRatio), MidpointRounding.AwayFromZero), 1);
				return RoundCountX(count.WithY(y), this.ValidatedItemCount, this.Criterion);
			} else {
				var x = Math.Max(Math.Round(Math.Sqrt(this.ValidatedItemCount * aspectRatio), MidpointRounding.AwayFromZero), 1);
				return RoundCountY(count.WithX(x), this.ValidatedItemCount, this.Criterion);
			}
		}

		private Vector2 RefineCount(Vector2 maxQuantity, Vector2 count) {
			// Only axes not fixed by Initial are capped. When one axis is capped, the other is
			// recomputed from the target and capped again. Example: room for 10 by 3, count 10 by
			// 5, target 50: rows become 3, then columns become round(16.67) = 17, capped to 10.
			if (this.Initial.Count.Y <= 0 && count.Y > maxQuantity.Y && this.Initial.Count.X <= 0 && count.X > maxQuantity.X) {
				count = maxQuantity;
			} else if (this.Initial.Count.Y <= 0 && count.Y > maxQuantity.Y) {
				count = count.WithY(maxQuantity.Y);
				if (this.Initial.Count.X <= 0) {
					count = RoundCountX(count, this.ValidatedItemCount, this.Criterion);
					if (count.X > maxQuantity.X) {
						count = count.WithX(maxQuantity.X);
					}
				}
			} else if (this.Initial.Count.X <= 0 && count.X > maxQuantity.X) {
				count = count.WithX(maxQuantity.X);
				if (this.Initial.Count.Y <= 0) {
					count = RoundCountY(count, this.ValidatedItemCount, this.Criterion);
					if (count.Y > maxQuantity.Y) {
						count = count.WithY(maxQuantity.Y);
					}
				}
			}
			return count;
		}

		private static Vector2 RoundCountX(Vector2 count, double desiredCount, CriterionMode criterionMode) {
			// Maximum modes floor so the product never exceeds the target. Minimum modes ceil so
			// the product reaches at least the target. Other modes round half away from zero;
			// Inclusive and Exclusive variants are treated alike. Example: target 50 with 6 rows
			// gives 8, 9 and 8 columns respectively. Zero rows give 0 columns, except that Minimum
			// modes force 1 by 1 for a positive target.
			switch (criterionMode) {
				case CriterionMode.MaximumInclusive:
				case CriterionMode.MaximumExclusive: {
					// ReSharper disable once CompareOfFloatsByEqualityOperator
					var x = count.Y == 0 ? 0 : Math.Floor(desiredCount / count.Y);
					return count.WithX(x);
				}
				case CriterionMode.MinimumExclusive:
				case CriterionMode.MinimumInclusive: {
					var x = count.Y == 0 ? 1 : Math.Ceiling(desiredCount / count.Y);
					var y = count.Y == 0 && desiredCount > 0 ? 1 : count.Y;
					return count.WithX(x).WithY(y);
				}
				default: {
					// ReSharper disable once CompareOfFloatsByEqualityOperator
					var x = count.Y == 0 ? 0 : Math.Round(desiredCount / count.Y, MidpointRounding.AwayFromZero);
					return count.WithX(x);
				}
			}
		}

		/// <summary>
		/// Mirror of RoundCountX with the axes swapped.
		/// </summary>
		private static Vector2 RoundCountY(Vector2 count, double desiredCount, CriterionMode criterionMode) {
			switch (criterionMode) {
				case CriterionMode.MaximumInclusive:
				case CriterionMode.MaximumExclusive: {
					// ReSharper disable once CompareOfFloatsByEqualityOperator
					var y = count.X == 0 ? 0 : Math.Floor(desiredCount / count.X);
					return count.WithY(y);
				}
				case CriterionMode.MinimumExclusive:
				case CriterionMode.MinimumInclusive: {
					var y = count.X == 0 ? 1 : Math.Ceiling(desiredCount / count.X);
					var x = count.X == 0 && desiredCount > 0 ? 1 : count.X;
					return count.WithY(y).WithX(x);
				}
				default: {
					// ReSharper disable once CompareOfFloatsByEqualityOperator
					var y = count.X == 0 ? 0 : Math.Round(desiredCount / count.X, MidpointRounding.AwayFromZero);
					return count.WithY(y);
				}
			}
		}

		/// <summary>
		/// A zero spacing divides the area evenly by the count. Otherwise, when fewer items than
		/// fit, spacing is multiplied by a whole factor of at least 1, so it stays a multiple of
		/// the original step. Example: width 100, item 10, spacing 10, 3 columns and room for 10
		/// give floor(90 / 30) = 3, so spacing becomes 30. The minimum spacing is applied last.
		/// </summary>
		private Vector2 CalculateSpacing(Vector2 itemSize, Vector2 minSpacing, Vector2 maxQuantity, Vector2 count, Vector2 spacing) {
			if (spacing.X == 0) {
				spacing = spacing.WithX(this.Size.X / count.X);
			} else if (!this.ContinuousY && count.X < maxQuantity.X && count.X > 0) {
				spacing = spacing.WithX(spacing.X * Math.Max(Math.Floor((this.Size.X - itemSize.X) / (spacing.X * (count.X - 0))), 1));
			}
			if (spacing.Y == 0) {
				spacing = spacing.WithY(this.Size.Y / count.Y);
			} else if (!this.ContinuousX && count.Y < maxQuantity.Y && count.Y > 0) {
				spacing = spacing.WithY(spacing.Y * Math.Max(Math.Floor((this.Size.Y - itemSize.Y) / (spacing.Y * (count.Y - 0))), 1));
			}

			spacing = spacing.WithX(Math.Max(spacing.X, minSpacing.X));
			spacing = spacing.WithY(Math.Max(spacing.Y, minSpacing.Y));

			return spacing;
		}

		private Vector2 CalculateStartSpacing(Vector2 count, Vector2 spacing, Vector2 startSpacing) {
			// A zero start offset centers the run of item positions. Example: width 100, 3 columns
			// and spacing 30 give (100 - 60) / 2 = 20. Explicit offsets are kept.
			if (startSpacing.X == 0) {
				startSpacing = startSpacing.WithX((this.Size.X - (count.X - 1) * spacing.X) / 2);
			}
			if (startSpacing.Y == 0) {
				startSpacing = startSpacing.WithY((this.Size.Y - (count.Y - 1) * spacing.Y) / 2);
			}
			return startSpacing;
		}

		private static Vector2 ValidateSpacing(Vector2 count, Vector2 spacing) {
			// With at most one item along an axis, spacing is set to 0. The start offset was
			// already computed, and (count - 1) times spacing was 0 there anyway for one item.
			if (count.X <= 1) {
				spacing = spacing.WithX(0);
			}
			if (count.Y <= 1) {
				spacing = spacing.WithY(0);
			}
			return spacing;
		}

		/// <summary>
		/// With the grid applied, the start offset goes through FloorNearest at the grid size, plus
		/// half a cell, relative to ModifiedGridOrigin. It is then shifted by a multiple of the
		/// grid size that balances the spare cells before and after the item block. On each axis,
		/// an explicit Initial start offset replaces the result.
		/// </summary>
		private Vector2 CalculateCeilngGridStartSpacing(bool applyGrid, bool centerGrid, Vector2 gridSize, Vector2 count, Vector2 spacing, Vector2 startSpacing) {
			var ceilingGridStartSpacing = Vector2.Origin;
			if (applyGrid) {
				var gridSizeFactor = this.Size / gridSize;
				var itemGridFactor = new Vector2(spacing.X * (count.X - 1), spacing.Y * (count.Y - 1)) / gridSize + 1;
				var modifiedGridStartSpacing = new Vector2(ValrefenMath.FloorNearest(startSpacing.X, gridSize.X) + gridSize.X / 2, ValrefenMath.FloorNearest(startSpacing.Y, gridSize.Y) + gridSize.Y / 2);
				var remainingGridFactor = (this.ModifiedGridOrigin + modifiedGridStartSpacing) / gridSize - 0.5;
				var centerOffset = ((gridSizeFactor - itemGridFactor - remainingGridFactor - remainingGridFactor) / 2).Round(0) * gridSize;
				ceilingGridStartSpacing = this.ModifiedGridOrigin + modifiedGridStartSpacing + centerOffset;
			} else {
				ceilingGridStartSpacing = startSpacing;
			}

			if (this.Initial.StartSpacing.X != 0) {
				ceilingGridStartSpacing = ceilingGridStartSpacing.WithX(startSpacing.X);
			}
			if (this.Initial.StartSpacing.Y != 0) {
				ceilingGridStartSpacing = ceilingGridStartSpacing.WithY(startSpacing.Y);
			}
			return ceilingGridStartSpacing;
		}

		#region IEquatable/Hash

		public override bool Equals(object other) {
			if (ReferenceEquals(this, other)) {
				return true;
			}
			if (other == null) {
				return false;
			}
			if (this.GetType() != other.GetType()) {
				return false;
			}

			return this.Equals((RectangularLayout)other);
		}

		/// <summary>
		/// Compares every serialized input with MemberwiseSingleObjectComparer, then the derived
		/// Final.
		/// </summary>
		public bool Equals(RectangularLayout other) {
			if (other == null) {
				return false;
			}
			var comparer = new MemberwiseSingleObjectComparer();
			if (!comparer.Equals(this._Size, other._Size)) {
				return false;
			}
			if (!comparer.Equals(this._ItemSize, other._ItemSize)) {
				return false;
			}
			if (!comparer.Equals(this._ApplyGrid, other._ApplyGrid)) {
				return false;
			}
			if (!comparer.Equals(this._CenterGrid, other._CenterGrid)) {
				return false;
			}
			if (!comparer.Equals(this._GridSize, other._GridSize)) {
				return false;
			}
			if (!comparer.Equals(this._GridOffset, other._GridOffset)) {
				return false;
			}
			if (!comparer.Equals(this._GridOrigin, other._GridOrigin)) {
				return false;
			}
			if (!comparer.Equals(this._ContinuousX, other._ContinuousX)) {
				return false;
			}
			if (!comparer.Equals(this._ContinuousY, other._ContinuousY)) {
				return false;
			}
			if (!comparer.Equals(this._DesiredItemCount, other._DesiredItemCount)) {
				return false;
			}
			if (this._Criterion != other._Criterion) {
				return false;
			}
			if (!comparer.Equals(this._Initial, other._Initial)) {
				return false;
			}
			// Final is compared even though it is derived; it is computed on both sides so that
			// equal inputs compare equal.
			if (!comparer.Equals(this.Final, other.Final)) {
				return false;
			}

			return true;
		}

		/// <summary>
		/// Held for the object's lifetime because its inputs do not change after construction;
		/// copies clear it.
		/// </summary>
		private int? _hashCodeCache;
		public override int GetHashCode() {
			if (_hashCodeCache.HasValue) {
				return _hashCodeCache.Value;
			}

			// Includes Final, so hashing runs the layout calculation. Null vectors hash as 0.
			_hashCodeCache = HashCodeCreator.Create(this._Size?.GetHashCode() ?? 0, this._ItemSize?.GetHashCode() ?? 0, this._ApplyGrid.GetHashCode(), this._CenterGrid.GetHashCode(), this._GridSize?.GetHashCode() ?? 0, this._GridOffset?.GetHashCode() ?? 0, this._GridOrigin?.GetHashCode() ?? 0, this._ContinuousX.GetHashCode(), this._ContinuousY.GetHashCode(), this._DesiredItemCount.GetHashCode(), this._Criterion.GetHashCode(), this._Initial?.GetHashCode() ?? 0, this.Final?.GetHashCode() ?? 0);

			return _hashCodeCache.Value;
		}

		#endregion
	}
}
