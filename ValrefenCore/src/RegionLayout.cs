using System;
using System.Collections.Generic;
using System.Collections.Immutable;

using System.Linq;

using Valrefen.Core.CalcPoints;


namespace Valrefen.Core
{
    /// <summary>
    /// Represents a pattern of regularly space items over a region.
    /// </summary>
    [System.ComponentModel.ImmutableObject(true)]
    [System.Runtime.Serialization.DataContract(Namespace = "")]
    public class RegionLayout : IEquatable<RegionLayout>
    {
        [System.Runtime.Serialization.DataMember(Name = nameof(Boundary))]
        private Region3 _Boundary;

        [System.Runtime.Serialization.DataMember(Name = nameof(ItemShape))]
        private Region3 _ItemShape;

        [System.Runtime.Serialization.DataMember(Name = nameof(ItemInsertionPoint))]
        private Vector3 _ItemInsertionPoint;

        [System.Runtime.Serialization.DataMember(Name = nameof(ItemRotation))]
        private double _ItemRotation;

        [System.Runtime.Serialization.DataMember(Name = nameof(Mask))]
        private Region3 _Mask;

        [System.Runtime.Serialization.DataMember(Name = nameof(ItemCount))]
        private Criterion _ItemCount;

        [System.Runtime.Serialization.DataMember(Name = nameof(RectangularLayout))]
        private RectangularLayout _RectangularLayout;

        [System.Runtime.Serialization.DataMember(Name = nameof(BoundaryOffset))]
        private double _BoundaryOffset;

        [System.Runtime.Serialization.DataMember(Name = nameof(MaskOffset))]
        private double _MaskOffset;

        [System.Runtime.Serialization.DataMember(Name = nameof(LayoutRotation))]
        private double _LayoutRotation;

        [System.Runtime.Serialization.DataMember(Name = nameof(LayoutOffset))]
        private Vector2 _LayoutOffset;

        [System.Runtime.Serialization.DataMember(Name = nameof(Stagger))]
        private StaggerSpacing _Stagger;

        [System.Runtime.Serialization.DataMember(Name = nameof(CalculationDepth))]
        private RegionLayoutCalculationDepth _CalculationDepth;

        /// <summary>
        /// The fields from here down are derived caches. They are not data members, so they are
        /// rebuilt lazily after deserialization.
        /// </summary>
        private Region3 _ModifiedBoundary;

        private Polygon3 _BoundingRectangle;

        private Transform3 _Transform;

        private Transform3 _ItemTransform;

        private Transform3 _ItemExtentsTransform;

        private Region3 _Grid;

        private ImmutableDictionary<string, RegionLayoutResult> _Results;

        private RegionLayoutResult _Result;

        private int? _hashCodeCache;


         #region INITIALIZATION

        public RegionLayout()
            : this(null, null, null, 0, null, null, null,
                   0, 0, 0, null, StaggerSpacing.None, RegionLayoutCalculationDepth.Default)
        {
        }

        public RegionLayout(Region3 boundary, Region3 itemShape, Vector3 itemInsertionPoint, double itemRotation,
                            Region3 mask, Criterion itemCount, RectangularLayout rectangularLayout,
                            double boundaryOffset, double maskOffset, double layoutRotation, Vector2 layoutOffset,
                            StaggerSpacing stagger, RegionLayoutCalculationDepth calculationDepth)
        {
            // Null inputs are replaced with empty defaults, so later derived properties can rely
            // on non-null inputs.
            this._Boundary = boundary ?? new Region3();
            this._ItemShape = itemShape ?? new Region3();
            this._ItemInsertionPoint = itemInsertionPoint ?? new Vector3();
            this._ItemRotation = itemRotation;
            this._Mask = mask ?? new Region3();
            this._ItemCount = itemCount ?? new Criterion();
            this._RectangularLayout = rectangularLayout ?? new RectangularLayout();
            this._BoundaryOffset = boundaryOffset;
            this._MaskOffset = maskOffset;
            this._LayoutRotation = layoutRotation;
            this._LayoutOffset = layoutOffset ?? new Vector2();
            this._Stagger = stagger;
            this._CalculationDepth = calculationDepth;
        }

        #endregion


        #region SHALLOW COPY

        /// <summary>
        /// Every With* method goes through here. The derived geometry and results are cleared after
        /// the change is applied, so the copy rebuilds them from its own inputs instead of reusing
        /// values computed for the old inputs.
        /// </summary>
        private RegionLayout ShallowCopyWith(Action<RegionLayout> action)
        {
            var copy = (RegionLayout)this.MemberwiseClone();
            action(copy);

            // These caches must be cleared after action(copy) runs. Clearing them before would not
            // matter, but leaving any one set would pair a stale value with new inputs.
            copy._ModifiedBoundary = null;
            copy._BoundingRectangle = null;
            copy._Transform = null;
            copy._ItemTransform = null;
            copy._ItemExtentsTransform = null;
            copy._Results = null;
            copy._Result = null;
            copy._Grid = null;
            copy._hashCodeCache = null;

            return copy;
        }

        #endregion


        #region INPUT PROPERTIES

        /// <summary>
        /// Overall bounds of the final layout.
        /// </summary>
        public Region3 Boundary => this._Boundary;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="Boundary"/>.
        /// </summary>
        public RegionLayout WithBoundary(Region3 value) => this.ShallowCopyWith(copy => copy._Boundary = value);

        /// <summary>
        /// Spacing and dimensions of the items within the final layout.
        /// </summary>
        public Region3 ItemShape => this._ItemShape;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="ItemShape"/>.
        /// </summary>
        public RegionLayout WithItemShape(Region3 value) => this.ShallowCopyWith(copy => copy._ItemShape = value);

        /// <summary>
        /// An <see cref="Vector3"/> that is pivot point for each item.
        /// </summary>
        public Vector3 ItemInsertionPoint => this._ItemInsertionPoint;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="ItemInsertionPoint"/>.
        /// </summary>
        public RegionLayout WithItemInsertionPoint(Vector3 value) => this.ShallowCopyWith(copy => copy._ItemInsertionPoint = value);

        /// <summary>
        /// The rotation of the items within the final layout.
        /// </summary>
        public double ItemRotation => this._ItemRotation;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="ItemRotation"/>.
        /// </summary>
        public RegionLayout WithItemRotation(double value) => this.ShallowCopyWith(copy => copy._ItemRotation = value);

        public Region3 Mask => this._Mask;
        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="Mask"/>.
        /// </summary>
        public RegionLayout WithMask(Region3 value) => this.ShallowCopyWith(copy => copy._Mask = value);

        /// <summary>
        /// The intended minimum number of items within the final layout.
        /// </summary>
        public Criterion ItemCount => this._ItemCount;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="ItemCount"/>.
        /// </summary>
        public RegionLayout WithItemCount(Criterion value) => this.ShallowCopyWith(copy => copy._ItemCount = value);

        /// <summary>
        /// Calculation settings that spawn a rectangular layout of items within the boundary.
        /// </summary>
        public RectangularLayout RectangularLayout => this._RectangularLayout;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="RectangularLayout"/>
        /// </summary>
        public RegionLayout WithRectangularLayout(RectangularLayout value) => this.ShallowCopyWith(copy => copy._RectangularLayout = value);

        /// <summary>
        /// Offset applied to the boundary geometry.
        /// </summary>
        public double BoundaryOffset => this._BoundaryOffset;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="BoundaryOffset"/>.
        /// </summary>
        public RegionLayout WithBoundaryOffset(double value) => this.ShallowCopyWith(copy => copy._BoundaryOffset = value);

        /// <summary>
        /// Offset applied to the mask geometry.
        /// </summary>
        public double MaskOffset => this._MaskOffset;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="MaskOffset"/>.
        /// </summary>
        public RegionLayout WithMaskOffset(double value) => this.ShallowCopyWith(copy => copy._MaskOffset = value);

        /// <summary>
        /// The rotation of the pattern within the final layout.
        /// </summary>
        public double LayoutRotation => this._LayoutRotation;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="LayoutRotation"/>.
        /// </summary>
        public RegionLayout WithLayoutRotation(double value) => this.ShallowCopyWith(copy => copy._LayoutRotation = value);

        /// <summary>
        /// The offset of the pattern within the final layout.
        /// </summary>
        public Vector2 LayoutOffset => this._LayoutOffset;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="LayoutOffset"/>.
        /// </summary>
        public RegionLayout WithLayoutOffset(Vector2 value) => this.ShallowCopyWith(copy => copy._LayoutOffset = value);

        /// <summary>
        /// The stagger applied to the row spacing within the final layout.
        /// </summary>
        public StaggerSpacing Stagger => this._Stagger;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="Stagger"/>.
        /// </summary>
        public RegionLayout WithStagger(StaggerSpacing value) => this.ShallowCopyWith(copy => copy._Stagger = value);

        /// <summary>
        /// The number of iterations used to calculate the region layout results.
        /// </summary>
        public RegionLayoutCalculationDepth CalculationDepth => this._CalculationDepth;

        /// <summary>
        /// Creates a new <see cref="RegionLayout"/> by copying this one and adjusting the <see cref="CalculationDepth"/>.
        /// </summary>
        public RegionLayout WithCalculationDepth(RegionLayoutCalculationDepth value) => this.ShallowCopyWith(copy => copy._CalculationDepth = value);

        #endregion


        #region INFERRED PROPERTIES

        /// <summary>
        /// This sets how many times the coarse pass may rescale the requested count before it
        /// stops.
        /// </summary>
        private int InitialIterationCount
        {
            get
            {
                switch (this.CalculationDepth)
                {
                    case RegionLayoutCalculationDepth.Low:
                        return 4;
                    case RegionLayoutCalculationDepth.Default:
                        return 6;
                    case RegionLayoutCalculationDepth.High:
                        return 8;
                    default:
                        return 6;
                }
            }
        }

        /// <summary>
        /// This sets how far the fine pass varies the row and column counts in each direction.
        /// </summary>
        private int SecondaryIterationRange
        {
            get
            {
                switch (this.CalculationDepth)
                {
                    case RegionLayoutCalculationDepth.Low:
                        return 2;
                    case RegionLayoutCalculationDepth.Default:
                        return 4;
                    case RegionLayoutCalculationDepth.High:
                        return 6;
                    default:
                        return 4;
                }
            }
        }

        /// <summary>
        /// The <see cref="Boundary"/> modified by the <see cref="BoundaryOffset"/> and the <see cref="Mask"/>.
        /// </summary>
        public Region3 ModifiedBoundary => this._ModifiedBoundary ?? (this._ModifiedBoundary = this.CalculateModifiedBoundary());

        /// <summary>
        /// Calculates the <see cref="ModifiedBoundary"/>.
        /// </summary>
        private Region3 CalculateModifiedBoundary()
        {
            // A negative buffer pulls the boundary inward by BoundaryOffset, while the mask below
            // grows outward by MaskOffset. A null boundary gives a null ModifiedBoundary, and
            // Calculate treats that as an empty result.
            var region = this.Boundary?.Buffer2D(-this.BoundaryOffset, 6);
            if (region == null)
            {
                return null;
            }
            var mask = this.Mask?.Buffer2D(this.MaskOffset, 6);
            // The subtraction only runs when the mask has surfaces. With the default empty mask,
            // the offset boundary is used as it is.
            if (mask != null && mask.Surfaces.Any())
            {
                region = Region3.Merge(region, mask, GeometryBooleanOperation.Subtract);
            }
            return region;
        }

        /// <summary>
        /// The bounding rectangle of the <see cref="ModifiedBoundary"/>.
        /// </summary>
        public Polygon3 BoundingRectangle => this._BoundingRectangle ?? (this._BoundingRectangle = this.CalculateBoundingRectangle());

        /// <summary>
        /// Calculates the <see cref="BoundingRectangle"/>.
        /// </summary>
        private Polygon3 CalculateBoundingRectangle()
        {
            // The bounding box is taken in the rotated layout frame and mapped back, so the
            // rectangle follows LayoutRotation rather than the world axes.
            var rotatedBoundary = this.ModifiedBoundary.Transform(this.Transform);
            return Polygon3.CreateRectangle(
                rotatedBoundary.BoundingBox.Extents.X, rotatedBoundary.BoundingBox.Extents.Y, rotatedBoundary.BoundingBox.Center
            ).Transform(this.Transform.Inverse);
        }

        /// <summary>
        /// A <see cref="Transform3"/> representing the translation and rotation of the layout.
        /// </summary>
        public Transform3 Transform => this._Transform ?? (this._Transform = this.CalculateTransform());

        /// <summary>
        /// Calculates the <see cref="Transform"/>.
        /// </summary>
        private Transform3 CalculateTransform()
        {
            // The layout is rotated by the negative LayoutRotation so the pattern's rows and
            // columns line up with the X and Y axes. All spacing and grid maths below works in
            // this axis-aligned local frame.
            var transform = Transform3.CreateRotation(Transform3.RotationAxis.Z, -this.LayoutRotation.ToRadians());
            var reference = this.ModifiedBoundary.Transform(transform);
            // The frame is then shifted so the rotated boundary's bounding-box minimum becomes the
            // origin. Results and the grid are mapped back to world space with Transform.Inverse.
            transform = transform.TranslateToOrigin(reference.BoundingBox.Minimum);
            return transform;
        }

        /// <summary>
        /// A <see cref="Transform3"/> representing the translation and rotation of an item shape.
        /// </summary>
        public Transform3 ItemTransform => this._ItemTransform ?? (this._ItemTransform = this.CalculateItemTransform());

        /// <summary>
        /// Calculates the <see cref="ItemTransform"/>.
        /// </summary>
        private Transform3 CalculateItemTransform()
        {
            var transform = Transform3.Identity
                .TranslateToOrigin(this.ItemInsertionPoint.WithZ(0))
                .Rotate(Transform3.RotationAxis.Z, this.ItemRotation.ToRadians())
                ;
            return transform;
        }

        /// <summary>
        /// A <see cref="Transform3"/> representing the translation and rotation of an item shape extents.
        /// </summary>
        public Transform3 ItemExtentsTransform => this._ItemExtentsTransform ?? (this._ItemExtentsTransform = this.CalculateItemExtentsTransform());

        /// <summary>
        /// Calculates the <see cref="ItemExtentsTransform"/>.
        /// </summary>
        private Transform3 CalculateItemExtentsTransform()
        {
            // Item extents are measured in the layout frame, so the item's own rotation is taken
            // relative to the layout rotation. With a layout at 30 and an item at 30 the net
            // rotation is 0.
            var transform = Transform3.Identity
                .TranslateToOrigin(this.ItemInsertionPoint.WithZ(0))
                .Rotate(Transform3.RotationAxis.Z, (this.LayoutRotation - this.ItemRotation).ToRadians())
                ;

            return transform;
        }

        /// <summary>
        /// A <see cref="Region3"/> that represents all the potential item positions.
        /// </summary>
        public Region3 Grid => this._Grid ?? (this._Grid = this.CalculateGrid());

        /// <summary>
        /// Calculates the <see cref="Grid"/>.
        /// </summary>
        private Region3 CalculateGrid()
        {
            var gridSurfaces = new List<Region3>();
            var region = this.ModifiedBoundary.Transform(this.Transform);
            Vector2 min = region.BoundingBox.Minimum.ToVector2();
            Vector2 max = region.BoundingBox.Maximum.ToVector2();
            Vector2 size = region.BoundingBox.Extents.ToVector2();
            Vector2 origin = this.RectangularLayout.GridOrigin.Transform(this.Transform).ToVector2();
            var rectangularLayout = this.RectangularLayout.WithSize(size).WithGridOrigin(origin);

            // Grid blocks are only built when the grid is switched on and both cell sizes are
            // positive. Otherwise the aggregate of an empty list is returned.
            if (rectangularLayout.ApplyGrid && rectangularLayout.GridSize.X > 0 && rectangularLayout.GridSize.Y > 0)
            {
                var rectangularOrigin = rectangularLayout.ModifiedGridOrigin;
                // Each distance from the grid origin to the region edge is rounded up to a whole
                // number of grid cells, so the blocks stay aligned to the origin and still cover
                // the whole region. With origin 10, min 3 and cell 4: 10 - ceil(7 to 8) = 2. With
                // max 21: 10 + ceil(11 to 12) = 22.
                double xPos = rectangularOrigin.X - (ValrefenMath.CeilingNearest(rectangularOrigin.X - min.X, rectangularLayout.GridSize.X));
                double xMax = rectangularOrigin.X + (ValrefenMath.CeilingNearest(max.X - rectangularOrigin.X, rectangularLayout.GridSize.X));
                double yPos = rectangularOrigin.Y - (ValrefenMath.CeilingNearest(rectangularOrigin.Y - min.Y, rectangularLayout.GridSize.Y));
                double yMax = rectangularOrigin.Y + (ValrefenMath.CeilingNearest(max.Y - rectangularOrigin.Y, rectangularLayout.GridSize.Y));
                for (; xPos <= xMax; xPos += rectangularLayout.GridSize.X)
                {
                    for (double y = yPos; y <= yMax; y += rectangularLayout.GridSize.Y)
                    {
                        var block = new Region3(new Surface3(Polygon3.CreateRectangle(new Vector3(xPos, y, 0), rectangularLayout.GridSize.X, rectangularLayout.GridSize.Y)));
                        var spatial = region.Relate2D(block);
                        if (spatial.Intersects)
                        {
                            // A block fully inside the region is kept whole. A block that only
                            // partly overlaps is clipped to the region. Blocks that only touch are
                            // skipped.
                            if (spatial.Contains)
                            {
                                gridSurfaces.Add(block);
                            }
                            else if (spatial.Overlaps)
                            {
                                var merge = Region3.Merge(block, region, GeometryBooleanOperation.And);
                                if (merge != null)
                                {
                                    gridSurfaces.Add(merge);
                                }
                            }
                        }

                    }

                }
            }
            return Region3.Aggregate(gridSurfaces).Transform(this.Transform.Inverse);
        }

        /// <summary>
        /// A collection of possible region layout results.
        /// </summary>
        private ImmutableDictionary<string, RegionLayoutResult> Results
        {
            get
            {
                // The first access runs the full search, which also fills Result.
                if (_Results == null)
                {
                    Calculate();
                }
                return _Results;
            }
        }

        /// <summary>
        /// The best result found, given the specified calculation criteria.
        /// </summary>
        public RegionLayoutResult Result
        {
            get
            {
                if (_Result == null)
                {
                    Calculate();
                }
                return _Result;
            }
        }

        /// <summary>
        /// Calculates the <see cref="Results"/> and <see cref="Result"/>.
        /// </summary>
        private void Calculate()
        {
            var results = new Dictionary<string, RegionLayoutResult>();
            // Without a boundary there is nothing to lay out. Result becomes an empty result and
            // Results becomes an empty dictionary.
            if (this.ModifiedBoundary == null)
            {
                _Result = new();
            }
            else
            {
                var boundary = this.ModifiedBoundary.Transform(this.Transform);
                Vector2 size = boundary.BoundingBox.Extents.ToVector2();
                Vector2 origin = this.RectangularLayout.GridOrigin.Transform(Transform).ToVector2();
                var layout = this.RectangularLayout.WithSize(size).WithGridOrigin(origin);
                Vector2 itemExtents = this.ItemShape.Transform(this.ItemExtentsTransform).BoundingBox.Extents.ToVector2();
                var itemShape = this.ItemShape.Transform(this.ItemTransform);
                // The search has two stages. A coarse pass scales the target count toward the
                // criterion, then a fine pass tries nearby row and column counts around the best
                // coarse result.
                CalculateInitialIterations(ref results, this.ItemCount, boundary, layout, itemShape, itemExtents, this.ItemRotation, this.Stagger, this.LayoutRotation, this.LayoutOffset);
                // First() needs at least one result. The initial pass always adds its first
                // result, because a unique check against an empty dictionary passes.
                var best = FindTheBestResults(results.Values, 1, null).First();
                CalculateSecondaryIterations(ref results, best, this.ItemCount, boundary, layout, itemShape, itemExtents, this.ItemRotation, this.Stagger, this.LayoutRotation, this.LayoutOffset);
                var result = FindTheBestResults(results.Values, 1, null).First();
                // Searching is done in the local layout frame. Only the stored results are mapped
                // back to world space.
                _Result = result.Transform(this.Transform.Inverse);
            }
            // Results are keyed by the final layout's string form, the same key AddResult uses.
            _Results = results.Values.Select(r => r.Transform(this.Transform.Inverse)).ToImmutableDictionary(r => r.RectangularLayout.Final.ToString());
        }

        /// <summary>
        /// Calculates a collection of general possible results.
        /// </summary>
        private void CalculateInitialIterations(ref Dictionary<string, RegionLayoutResult> results, Criterion itemCount, Region3 boundary, 
            RectangularLayout layout, Region3 itemShape, Vector2 itemExtents, double itemRotation, StaggerSpacing stagger, double layoutRotation, Vector2 layoutOffset)
        {
            // calculatedCount is the requested item count fed to the rectangular layout. It is
            // rescaled after each try according to how far the valid item count fell from the
            // target.
            var calculatedCount = itemCount.TargetValue;
            for (int i = 1; i <= this.InitialIterationCount; i++)
            {
                var rectangularLayout = CalculateRectangularLayout(calculatedCount, layout, boundary.BoundingBox.Extents.ToVector2(), itemExtents);
                var result = results.GetValueOrDefaultValrefen(rectangularLayout.Final.ToString());
                result = result ?? CalculateResult(rectangularLayout, boundary, itemCount, itemShape, itemRotation, stagger, layoutRotation, layoutOffset);

                AddResult(result, results);
                if (result.IsMet)
                {
                    break;
                }
                switch (result.CalculatedResult)
                {
                    case CriterionResult.TooLow:
                        if (result.CalculatedValue == 0)
                        {
                            // When no items fit, scaling by a ratio would divide by zero, so the
                            // request is doubled instead.
                            calculatedCount *= 2;
                        }
                        else
                        {
                            // The ratio is damped by 0.937 so the request does not overshoot.
                            // Target 100 with 40 valid gives 100 / 40 * 0.937 = 2.3425, so a
                            // request of 100 becomes 234.25.
                            var ratio = result.ItemCount.TargetValue / result.CalculatedValue * .937;
                            if (calculatedCount * ratio > calculatedCount)
                            {
                                calculatedCount *= ratio;
                            }
                            else
                            {
                                // If the damped ratio would not increase the request, the request
                                // is grown by its own ratio to the valid count instead. A request
                                // of 100 with 95 valid becomes about 105.3.
                                calculatedCount *= (calculatedCount / result.CalculatedValue);
                            }
                        }
                        break;
                    case CriterionResult.TooHigh:
                        // Too many items scales the request down in proportion. Target 100 with
                        // 125 valid multiplies the request by 0.8.
                        calculatedCount *= (result.ItemCount.TargetValue / result.CalculatedValue);
                        break;
                }


                // If there are only a small number of unique results, no need for further calculations.
                var redundantFilter = Convert.ToInt32(this.InitialIterationCount / 2.0);
                // The window is half the iteration count, but never below 2. For Low, Default and
                // High that gives 2, 3 and 4.
                redundantFilter = Math.Max(redundantFilter, 2);
                // The search stops early when the last results in the window all give the same
                // valid item count, since further scaling is not changing the outcome.
                if (results.Count >= redundantFilter && results.Values.Skip(Math.Max(0, results.Values.Count - redundantFilter)).Select(x => x.ValidItems.Count).Distinct().Count() == 1)
                {
                    break;
                }
            }
        }

        /// <summary>
        /// Calculates a collection of specific possible results.
        /// </summary>
        private void CalculateSecondaryIterations(ref Dictionary<string, RegionLayoutResult> results, RegionLayoutResult seed, Criterion itemCount, Region3 boundary,
            RectangularLayout layout, Region3 itemShape, Vector2 itemExtents, double itemRotation, StaggerSpacing stagger, double layoutRotation, Vector2 layoutOffset)
        {
            // dx and dy walk the sequence 0, 1, -1, 2, -2 and so on, up to
            // SecondaryIterationRange. With a range of 2, that gives a 5 by 5 neighbourhood around
            // the seed's row and column counts.
            int dx = 0; while (Math.Abs(dx) <= this.SecondaryIterationRange)
            {
                int dy = 0; while (Math.Abs(dy) <= this.SecondaryIterationRange)
                {
                    // The zero offset is the seed itself, which is already in the results.
                    if (dx != 0 || dy != 0)
                    {
                        var calculatedCount = seed.RectangularLayout.Final.Count;
                        calculatedCount = new Vector2(calculatedCount.X + dx, calculatedCount.Y + dy);
                        // Convert.ToInt32 rounds to the nearest integer, with ties going to even.
                        // Counts that round to zero or below are skipped.
                        if (Convert.ToInt32(calculatedCount.X) <= 0 || Convert.ToInt32(calculatedCount.Y) <= 0)
                        {
                            // A skipped offset must still advance dy before continue, or the loop
                            // would repeat the same value forever.
                            dy *= -1;
                            if (dy >= 0)
                            {
                                dy++;
                            }
                            continue;
                        }
                        var rectangularLayout = CalculateRectangularLayout(calculatedCount, layout, boundary.BoundingBox.Extents.ToVector2(), itemExtents);
                        // Layouts already calculated under the same key are not recomputed.
                        if (results.GetValueOrDefaultValrefen(rectangularLayout.Final.ToString()) == null)
                        {
                            AddResult(CalculateResult(rectangularLayout, boundary, itemCount, itemShape, itemRotation, stagger, layoutRotation, layoutOffset), results);
                        }
                    }
                    dy *= -1;
                    if (dy >= 0)
                    {
                        dy++;
                    }
                }
                dx *= -1;
                if (dx >= 0)
                {
                    dx++;
                }
            }
        }

        /// <summary>
        /// Calculates a <see cref="RectangularLayout"/> result.
        /// </summary>
        private static RegionLayoutResult CalculateResult(RectangularLayout rectangularLayout, Region3 boundary, Criterion itemCount, Region3 itemShape,
            double itemRotation, StaggerSpacing stagger, double layoutRotation, Vector2 layoutOffset)
        {
            // Items start at the layout's first spacing position, moved by the user LayoutOffset.
            // That point is stored on the result as its insertion point.
            var layoutInsertionPoint = rectangularLayout.Final.StartSpacing + layoutOffset;
            var items = GenerateLayoutItems(boundary, rectangularLayout, layoutRotation, layoutInsertionPoint, itemShape, itemRotation, stagger);
            return new(itemCount, rectangularLayout, layoutInsertionPoint, items);
        }


        /// <summary>
        /// Created a ranked list of the closest results to the requested outputs.
        /// </summary>
        /// <param name="count">The maximum number of results to return.</param>
        public List<RegionLayoutResult> FindTheBestResults(int count)
        {
            return FindTheBestResults(count, null);
        }

        /// <summary>
        /// Created a ranked list of the closest results, excluding a result and similar results.
        /// </summary>
        /// <param name="count">The maximum number of results to return.</param>
        /// <param name="excludeResult">A <see cref="RegionLayoutResult"/> and similar results that will not be included.</param>
        public List<RegionLayoutResult> FindTheBestResults(int count, RegionLayoutResult excludeResult)
        {
            return FindTheBestResults(this.Results.Values, count, excludeResult);
        }

        /// <summary>
        /// Created a ranked list of the closest results, excluding a result and similar results.
        /// </summary>
        private static List<RegionLayoutResult> FindTheBestResults(IEnumerable<RegionLayoutResult> results, int count, RegionLayoutResult excludeResult)
        {
            // Any result redundant with excludeResult is dropped before ranking, along with the
            // excluded result itself.
            var filteredResults = excludeResult == null ? results : results.Where(x => !RegionLayoutResult.ResultsAreRedundant(x, excludeResult));
            // Results that meet the criterion come first, closest to the target first. Ties are
            // broken by larger area aspect variance, then smaller coverage, then smaller item
            // aspect variance. The variances are rounded to 6 decimals so float noise does not
            // reorder them.
            var metResults = filteredResults.Where(r => r.IsMet).OrderBy(r => r.ItemCount.AbsoluteVariance(r.CalculatedValue, r.ItemCount.Metric.ValueUnits()))
                .ThenByDescending(r => r.RectangularLayout.FinalAreaAspectRatioVariance.Round(DisplayPrecisionMode.FixedDecimals, 6))
                .ThenBy(r => r.RectangularLayout.FinalCoverageArea)
                .ThenBy(r => r.RectangularLayout.FinalItemAspectRatioVariance.Round(DisplayPrecisionMode.FixedDecimals, 6))
                .ThenBy(r => r.CalculatedValue).DistinctBy(r => r.CalculatedValue);
            // Unmet results rank after all met ones, closest to the target first, then by smaller
            // area aspect variance and larger coverage.
            var unmetResults = filteredResults.Except(metResults).OrderBy(x => x.ItemCount.AbsoluteVariance(x.CalculatedValue, x.ItemCount.Metric.ValueUnits()))
                .ThenBy(r => r.RectangularLayout.FinalAreaAspectRatioVariance)
                .ThenByDescending(r => r.RectangularLayout.FinalCoverageArea.Round(DisplayPrecisionMode.FixedDecimals, 6))
                .ThenBy(r => r.RectangularLayout.FinalItemAspectRatioVariance)
                .ThenBy(r => r.CalculatedValue).DistinctBy(r => r.CalculatedValue);
            // DistinctBy keeps the first, best-ranked result for each valid item count. The list
            // therefore never holds two results with the same count.
            return metResults.Concat(unmetResults).DistinctBy(r => r.CalculatedValue).Take(count).ToList();
        }

        /// <summary>
        /// Adds a <see cref="RegionLayoutResult"/> to the collection of results, if it isn't redundant with results already in the collection.
        /// </summary>
        private static void AddResult(RegionLayoutResult result, IDictionary<string, RegionLayoutResult> results)
        {
            // Redundant results are dropped rather than replaced, so the first result found for a
            // layout is kept.
            if (ResultIsUnique(result, results))
            {
                results.Add(result.RectangularLayout.Final.ToString(), result);
            }
        }

        /// <summary>
        /// Returns <c>true</c> if the <see cref="RegionLayoutResult"/>, is not redundant with results already in the collection.
        /// </summary>
        private static bool ResultIsUnique(RegionLayoutResult result, IDictionary<string, RegionLayoutResult> results)
        {
            return results.Values.All(r => !RegionLayoutResult.ResultsAreRedundant(result, r));
        }

        /// <summary>
        /// Returns a new <see cref="RectangularLayout"/> that enforces calculated values for <see cref="RectangularLayout.Initial"/> and <see cref="RectangularLayout.Secondary"/>.
        /// </summary>
        private static RectangularLayout CalculateRectangularLayout(Vector2 count, RectangularLayout rectangularLayout, Vector2 size, Vector2 itemSize)
        {
            // The row and column counts become a desired total of X times Y. Any initial count the
            // layout left at zero is then pinned to the requested count, so the fine search
            // controls rows and columns directly.
            var rr = CalculateRectangularLayout(count.X * count.Y, rectangularLayout, size, itemSize);
            var countX = rr.Initial.Count.X == 0 ? count.X : rr.Initial.Count.X;
            var countY = rr.Initial.Count.Y == 0 ? count.Y : rr.Initial.Count.Y;
            rr = rr.WithInitial(rr.Initial.WithCount(new Vector2(countX, countY)));
            return rr;
        }

        /// <summary>
        /// Returns a new <see cref="RectangularLayout"/> that has been adjusted to manage a minimum <see cref="RectangularLayout.DesiredItemCount"/>.
        /// </summary>
        private static RectangularLayout CalculateRectangularLayout(double count, RectangularLayout rectangularLayout, Vector2 size, Vector2 itemSize)
        {
            // Size and item size are applied before the desired count, so the count is resolved
            // against the current area and item extents.
            return CalculateRectangularLayout(rectangularLayout, size, itemSize).WithDesiredItemCount(count);
        }

        /// <summary>
        /// Returns a new <see cref="RectangularLayout"/> with the specified values for  <see cref="RectangularLayout.Size"/> and <see cref="RectangularLayout.ItemSize"/>.
        /// </summary>
        private static RectangularLayout CalculateRectangularLayout(RectangularLayout rectangularLayout, Vector2 size, Vector2 itemSize)
        {
            return rectangularLayout.WithSize(size).WithItemSize(itemSize);
        }

        /// <summary>
        /// Creates the final list of <see cref="RegionLayoutItem"/>.
        /// </summary>
        private static List<RegionLayoutItem> GenerateLayoutItems(Region3 boundary, RectangularLayout layout, double layoutRotation, Vector2 itemOrigin,
            Region3 itemShape, double itemRotation, StaggerSpacing staggerSpacing)
        {
            var items = new List<RegionLayoutItem>();
            // The diagonal length of the item's bounding box is used as a conservative radius for
            // the quick validity test.
            var itemExtents = itemShape.BoundingBox.Extents.Magnitude();
            // With one column or fewer there is no spacing to use, so the cell takes the full
            // layout width. The same applies to rows and height below.
            var itemWidth = layout.Final.Count.X <= 1 ? layout.Size.X : layout.Final.Spacing.X;
            var itemHeight = layout.Final.Count.Y <= 1 ? layout.Size.Y : layout.Final.Spacing.Y;
            // Every grid cell produces an item, including those that do not fit. Validity is
            // recorded on the item rather than used as a filter.
            for (int w = 0; w < Convert.ToInt32(layout.Final.Count.X); w++)
            {
                var gridX = itemOrigin.X + (w * layout.Final.Spacing.X);
                for (int h = 0; h < Convert.ToInt32(layout.Final.Count.Y); h++)
                {
                    var gridY = itemOrigin.Y + (h * layout.Final.Spacing.Y);
                    // Stagger values below 1 act as 1, which gives no shift. With stagger 2 and an
                    // X spacing of 10, every second row moves right by 5.
                    int stagger = Math.Max(Convert.ToInt32(staggerSpacing), 1);
                    double yChange = (h % stagger) * (layout.Final.Spacing.X / stagger);
                    var position = new Vector3(gridX + yChange, gridY, 0);
                    var rotation = itemRotation;
                    var shape = Polygon3.CreateRectangle(itemWidth, itemHeight, position);

                    // The shape is moved to the cell position and then turned about that position
                    // by the negative layout rotation. Each item keeps its place while its
                    // orientation matches the layout.
                    var transform = Transform3.CreateTranslation(position).Rotate(position, Vector3.UnitZ, -layoutRotation.ToRadians());
                    var geometry = itemShape.Transform(transform);

                    // Item validity is checked against the boundary in the same local frame the
                    // positions were generated in.
                    var itemIsValid = ItemIsValid(geometry, position, itemExtents, boundary);
                    var item = new RegionLayoutItem(geometry, position, rotation, shape, h, w, itemIsValid);
                    items.Add(item);
                }
            }
            return items;
        }

        /// <summary>
        /// Is the item geometry fully within the boundary region.
        /// </summary>
        private static bool ItemIsValid(Region3 geometry, Vector3 position, double itemExtents, Region3 boundary)
        {
            // if the corner/center point is inside the boundary
            return boundary.DistanceToArea2D(position) == 0 &&
                // and the corner/center point to boundary distance is greater than the item extents of the shape
                (boundary.DistanceToBoundary2D(position) > itemExtents ||
                // or the boundary contains the transformed item geometry
                boundary.Contains2D(geometry));
        }

        #endregion


        #region EQUALS & HASHCODE

        /// <summary>
        /// Returns <c>true</c> if this instance is equal to another instance.
        /// </summary>
        public override bool Equals(object other)
        {
            // With object operands, == compares references, so this is an identity shortcut.
            if (this == other)
            {
                return true;
            }
            if (other is null)
            {
                return false;
            }
            // Exact type matching keeps equality symmetric when a subclass is compared.
            if (this.GetType() != other.GetType())
            {
                return false;
            }
            return this.Equals((RegionLayout)other);
        }

        /// <summary>
        /// Returns <c>true</c> if this instance is equal to another instance.
        /// </summary>
        public bool Equals(RegionLayout other)
        {
            if (other is null)
            {
                return false;
            }
            // Only the serialized input fields are compared. Cached geometry and results are
            // derived from them and are ignored.
            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(this._Boundary, other._Boundary))
            {
                return false;
            }
            if (!comparer.Equals(this._ItemShape, other._ItemShape))
            {
                return false;
            }
            if (!comparer.Equals(this._ItemInsertionPoint, other._ItemInsertionPoint))
            {
                return false;
            }
            if (!comparer.Equals(this._ItemRotation, other._ItemRotation))
            {
                return false;
            }
            if (!comparer.Equals(this._Mask, other._Mask))
            {
                return false;
            }
            if (!comparer.Equals(this._ItemCount, other._ItemCount))
            {
                return false;
            }
            if (!comparer.Equals(this._RectangularLayout, other._RectangularLayout))
            {
                return false;
            }
            if (!comparer.Equals(this._BoundaryOffset, other._BoundaryOffset))
            {
                return false;
            }
            if (!comparer.Equals(this._MaskOffset, other._MaskOffset))
            {
                return false;
            }
            if (!comparer.Equals(this._LayoutRotation, other._LayoutRotation))
            {
                return false;
            }
            if (!comparer.Equals(this._LayoutOffset, other._LayoutOffset))
            {
                return false;
            }
            if (!comparer.Equals(this._Stagger, other._Stagger))
            {
                return false;
            }
            if (!comparer.Equals(this._CalculationDepth, other._CalculationDepth))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns the unique hash code.
        /// </summary>
        public override int GetHashCode()
        {
            // The hash is computed once, from the input fields only. This relies on those fields
            // not changing after construction.
            if (this._hashCodeCache != null)
            {
                return this._hashCodeCache.GetValueOrDefault();
            }
            _hashCodeCache = HashCodeCreator.Create(
                this._Boundary?.GetHashCode() ?? 0,
                this._ItemShape?.GetHashCode() ?? 0,
                this._ItemInsertionPoint?.GetHashCode() ?? 0,
                this._ItemRotation.GetHashCode(),
                this._Mask?.GetHashCode() ?? 0,
                this._ItemCount?.GetHashCode() ?? 0,
                this._RectangularLayout?.GetHashCode() ?? 0,
                this._BoundaryOffset.GetHashCode(),
                this._MaskOffset.GetHashCode(),
                this._LayoutRotation.GetHashCode(),
                this._LayoutOffset?.GetHashCode() ?? 0,
                this._Stagger.GetHashCode(),
                this._CalculationDepth.GetHashCode()
                );
            return this._hashCodeCache.GetValueOrDefault();
        }

        #endregion
    }
}
