/*
 * Two immutable records hold layout output: RegionLayoutItem describes one placed region with its
 * geometry, position, rotation, grid cell, row, column and a validity flag, and RegionLayoutResult
 * gathers such items with the count criterion and rectangular layout that go with them. Neither
 * type has setters; each With method clones the object memberwise, changes one field and clears
 * the copy's cached hash, leaving the original untouched. RegionLayoutResult derives lists of
 * valid and invalid items on first read and judges its criterion against the number of valid
 * items. Equality is field by field and the hash is cached.
 */
using Valrefen.Core.Extensions;
using Valrefen.Core.DataContractCaching;
using Valrefen.Core.OsgbExtensions;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Xml.Schema;

namespace Valrefen.Core
{
    /// <summary>
    /// Holds the output from layout methods for individual regions.
    /// </summary>
    [ImmutableObject(true)]
    [System.Runtime.Serialization.DataContract(Namespace = "")]
    public class RegionLayoutItem : IEquatable<RegionLayoutItem>
    {
        /// <summary>
        /// These private fields are the serialized state; each Name fixes the data-contract member
        /// name independently of the field name.
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "Geometry")]
        private Region3 _Geometry;
        [System.Runtime.Serialization.DataMember(Name = "Position")]
        private Vector3 _Position;
        [System.Runtime.Serialization.DataMember(Name = "Rotation")]
        private double _Rotation;
        [System.Runtime.Serialization.DataMember(Name = "Cell")]
        private Polygon3 _Cell;
        [System.Runtime.Serialization.DataMember(Name = "Row")]
        private int _Row;
        [System.Runtime.Serialization.DataMember(Name = "Column")]
        private int _Column;
        [System.Runtime.Serialization.DataMember(Name = "IsValid")]
        private bool _IsValid;
        // Cache for GetHashCode
        private int? _hashCodeCache = null;

        /// <summary>
        /// Passes nulls and defaults so the main constructor substitutes a new Region3, a new
        /// Vector3 and a polygon with no vertices, with rotation 0, row and column 0 and IsValid
        /// false.
        /// </summary>
        public RegionLayoutItem() : this(null, null, default, null, default, default, default)
        {
        }

        public RegionLayoutItem(Region3 geometry, Vector3 position, double rotation, Polygon3 cell, int row, int column, bool isValid)
        {
            // Null reference arguments are replaced here, so Geometry, Position and Cell are
            // non-null after construction.
            _Geometry = geometry ?? new Region3();
            _Position = position ?? new Vector3();
            _Rotation = rotation;
            _Cell = cell ?? new Polygon3(Array.Empty<Vector3>());
            _Row = row;
            _Column = column;
            _IsValid = isValid;
        }

        /// <summary>
        /// Note that this method does NOT clone the object.
        /// </summary>
        private RegionLayoutItem ShallowCopyWith(Action<RegionLayoutItem> action)
        {
            // MemberwiseClone copies field references, so the copy shares its Geometry, Position
            // and Cell objects with the original. The cached hash is cleared before the change is
            // applied; otherwise the copy would report the original's hash.
            RegionLayoutItem copy = (RegionLayoutItem)this.MemberwiseClone();
            copy._hashCodeCache = null;
            action(copy);
            return copy;
        }

        public Region3 Geometry
        {
            get => _Geometry;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutItem"/> with the <see cref="Geometry"/> value replaced.
        /// </summary>
        public RegionLayoutItem WithGeometry(Region3 value)
        {
            return ShallowCopyWith(copy => copy._Geometry = value);
        }
        public Vector3 Position
        {
            get => _Position;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutItem"/> with the <see cref="Position"/> value replaced.
        /// </summary>
        public RegionLayoutItem WithPosition(Vector3 value)
        {
            return ShallowCopyWith(copy => copy._Position = value);
        }
        public double Rotation
        {
            get => _Rotation;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutItem"/> with the <see cref="Rotation"/> value replaced.
        /// </summary>
        public RegionLayoutItem WithRotation(double value)
        {
            return ShallowCopyWith(copy => copy._Rotation = value);
        }
        public Polygon3 Cell
        {
            get => _Cell;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutItem"/> with the <see cref="Cell"/> value replaced.
        /// </summary>
        public RegionLayoutItem WithCell(Polygon3 value)
        {
            return ShallowCopyWith(copy => copy._Cell = value);
        }
        public int Row
        {
            get => _Row;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutItem"/> with the <see cref="Row"/> value replaced.
        /// </summary>
        public RegionLayoutItem WithRow(int value)
        {
            return ShallowCopyWith(copy => copy._Row = value);
        }
        public int Column
        {
            get => _Column;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutItem"/> with the <see cref="Column"/> value replaced.
        /// </summary>
        public RegionLayoutItem WithColumn(int value)
        {
            return ShallowCopyWith(copy => copy._Column = value);
        }
        public bool IsValid
        {
            get => _IsValid;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutItem"/> with the <see cref="IsValid"/> value replaced.
        /// </summary>
        public RegionLayoutItem WithIsValid(bool value)
        {
            return ShallowCopyWith(copy => copy._IsValid = value);
        }

        /// <summary>
        /// Each chained With call makes a new copy, so this builds three objects and returns the
        /// last; Rotation, Row, Column and IsValid carry over unchanged.
        /// </summary>
        public RegionLayoutItem Transform(Transform3 transformation)
        {
            return this.WithGeometry(this.Geometry!.Transform(transformation))
                .WithPosition(this.Position!.Transform(transformation))
                .WithCell(this.Cell!.Transform(transformation));
        }

        #region Equatable Support
        public override bool Equals(object? other)
        {
            if (ReferenceEquals(this, other))
                return true;

            if (other is null || GetType() != other.GetType())
                return false;

            return Equals((RegionLayoutItem)other);
        }

        public bool Equals(RegionLayoutItem? other)
        {
            if (other is null)
                return false;

            if (ReferenceEquals(this, other))
                return true;

            // All seven fields must match under this comparer, the Rotation double included.
            MemberwiseSingleObjectComparer comparer = new();

            if (!comparer.Equals(_Geometry, other._Geometry)) return false;
            if (!comparer.Equals(_Position, other._Position)) return false;
            if (!comparer.Equals(_Rotation, other._Rotation)) return false;
            if (!comparer.Equals(_Cell, other._Cell)) return false;
            if (!comparer.Equals(_Row, other._Row)) return false;
            if (!comparer.Equals(_Column, other._Column)) return false;
            if (!comparer.Equals(_IsValid, other._IsValid)) return false;

            return true;
        }

        /// <summary>
        /// Uses the same seven fields as Equals, so equal items hash alike; the value is stored
        /// until a With call produces a copy with the cache cleared.
        /// </summary>
        public override int GetHashCode()
        {
            if (_hashCodeCache is not null)
                return _hashCodeCache.Value;

            _hashCodeCache = HashCodeCreator.Create(
                _Geometry?.GetHashCode() ?? 0,
                _Position?.GetHashCode() ?? 0,
                _Rotation.GetHashCode(),
                _Cell?.GetHashCode() ?? 0,
                _Row.GetHashCode(),
                _Column.GetHashCode(),
                _IsValid.GetHashCode()
                );
            return _hashCodeCache.Value;
        }
        #endregion
    }

    /// <summary>
    /// Holds the output from layout methods for collections of regions.
    /// </summary>
    [ImmutableObject(true)]
    [System.Runtime.Serialization.DataContract(Namespace = "")]
    public class RegionLayoutResult : IEquatable<RegionLayoutResult>
    {
        /// <summary>
        /// Besides these four serialized fields, the valid and invalid lists below are caches
        /// derived from Items and are not data members.
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "ItemCount")]
        private Criterion _ItemCount;
        [System.Runtime.Serialization.DataMember(Name = "RectangularLayout")]
        private RectangularLayout _RectangularLayout;
        [System.Runtime.Serialization.DataMember(Name = "ItemOrigin")]
        private Vector2 _ItemOrigin;
        [System.Runtime.Serialization.DataMember(Name = "Items")]
        private ImmutableArray<RegionLayoutItem> _Items;

        /// <summary>
        /// Built on first read and then kept; WithItems clears them so they always describe the
        /// current Items array.
        /// </summary>
        private List<RegionLayoutItem>? _ValidItems = null;
        private List<RegionLayoutItem>? _InvalidItems = null;

        // Cache for GetHashCode
        private int? _hashCodeCache = null;

        /// <summary>
        /// With all arguments null, the main constructor substitutes a new Criterion, a new
        /// RectangularLayout and Vector2.Origin, and passes the null items through
        /// EmptyIfNullValrefen.
        /// </summary>
        public RegionLayoutResult() : this(null, null, null, null) { }

        public RegionLayoutResult(Criterion itemCount, RectangularLayout rectangularLayout, Vector2 itemOrigin, IEnumerable<RegionLayoutItem> items)
        {
            _ItemCount = itemCount ?? new Criterion();
            _RectangularLayout = rectangularLayout ?? new RectangularLayout();
            _ItemOrigin = itemOrigin ?? Vector2.Origin;
            // ToImmutableArray takes a snapshot, so later changes to the caller's collection do
            // not reach this result.
            _Items = items.EmptyIfNullValrefen().ToImmutableArray();
        }

        /// <summary>
        /// Note that this method does NOT clone the object.
        /// </summary>
        private RegionLayoutResult ShallowCopyWith(Action<RegionLayoutResult> action)
        {
            // The copy shares the cached valid and invalid lists with the original; only WithItems
            // resets them, because the other fields do not change which items are valid.
            RegionLayoutResult copy = (RegionLayoutResult)this.MemberwiseClone();
            copy._hashCodeCache = null;
            action(copy);
            return copy;
        }

        public Criterion ItemCount
        {
            get => _ItemCount;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutResult"/> with the <see cref="ItemCount"/> value replaced.
        /// </summary>
        public RegionLayoutResult WithItemCount(Criterion value)
        {
            return ShallowCopyWith(copy => copy._ItemCount = value);
        }
        public RectangularLayout RectangularLayout
        {
            get => _RectangularLayout;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutResult"/> with the <see cref="RectangularLayout"/> value replaced.
        /// </summary>
        public RegionLayoutResult WithRectangularLayout(RectangularLayout value)
        {
            return ShallowCopyWith(copy => copy._RectangularLayout = value);
        }
        public Vector2 ItemOrigin
        {
            get => _ItemOrigin;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutResult"/> with the <see cref="ItemOrigin"/> value replaced.
        /// </summary>
        public RegionLayoutResult WithItemOrigin(Vector2 value)
        {
            return ShallowCopyWith(copy => copy._ItemOrigin = value);
        }
        public ImmutableArray<RegionLayoutItem> Items
        {
            get => _Items;
        }

        /// <summary>
        /// Returns a shallow copy of the <see cref="RegionLayoutResult"/> with the <see cref="Items"/> value replaced.
        /// </summary>
        public RegionLayoutResult WithItems(ImmutableArray<RegionLayoutItem> value)
        {
            // Items changes here, so both derived lists are cleared as well as the hash cache that
            // ShallowCopyWith already resets.
            return ShallowCopyWith(copy =>
            {
                copy._Items = value;
                copy._ValidItems = null;
                copy._InvalidItems = null;
            });
        }

        /// <summary>
        /// The criterion value is the number of valid items as a double; five items of which three
        /// are valid give 3.
        /// </summary>
        public double CalculatedValue => this.ValidItems.Count;
        /// <summary>
        /// CalculatedResult and IsMet both hand that count to ItemCount, together with the units
        /// that CalcPoints.MetricExtensions.ValueUnits reports for its Metric.
        /// </summary>
        public CriterionResult CalculatedResult => this.ItemCount.Result(this.CalculatedValue, CalcPoints.MetricExtensions.ValueUnits(this.ItemCount.Metric));
        public bool IsMet => this.ItemCount.IsMet(this.CalculatedValue, CalcPoints.MetricExtensions.ValueUnits(this.ItemCount.Metric));
        /// <summary>
        /// Where keeps the original item order, which ResultsAreRedundant depends on when it pairs
        /// items by index.
        /// </summary>
        public List<RegionLayoutItem> ValidItems => _ValidItems ??= this.Items.Where(x => x.IsValid).ToList();
        public List<RegionLayoutItem> InvalidItems => _InvalidItems ??= this.Items.Where(x => x.IsValid == false).ToList();

        public RegionLayoutResult Transform(Transform3 transform)
        {
            // The origin goes through the 3D transform and back to 2D with ToVector2; items are
            // transformed one by one, and WithItems then resets the valid and invalid caches for
            // the new array.
            return this.WithItemOrigin(this.ItemOrigin.Transform(transform).ToVector2())
                   .WithItems(this.Items.Select(x => x.Transform(transform)).ToImmutableArray());
        }


        /// <summary>
        /// Two results are redundant when they have the same number of valid items and each pair at
        /// the same index has equal Position, compared with !=, and exactly equal Rotation. Invalid
        /// items and all other fields are ignored. E.g. 3 valid items against 2 returns false at
        /// once, while two results with no valid items return true.
        /// </summary>
        public static bool ResultsAreRedundant(RegionLayoutResult a, RegionLayoutResult b)
        {
            if (a.ValidItems.Count == b.ValidItems.Count)
            {
                for (int i = 0; i < a.ValidItems.Count; i++)
                {
                    if(a.ValidItems[i].Position != b.ValidItems[i].Position)
                    {
                        return false;
                    }
                    if (a.ValidItems[i].Rotation != b.ValidItems[i].Rotation)
                    {
                        return false;
                    }
                }
            }
            else
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// The variance and coverage figures are formatted to three decimals.
        /// </summary>
        public override string ToString()
        {
            return $"({this.IsMet}, {this.CalculatedValue}, {this.RectangularLayout.Final}, {this.RectangularLayout.FinalAreaAspectRatioVariance:F3}, {this.RectangularLayout.FinalItemAspectRatioVariance:F3}, {this.RectangularLayout.FinalCoverageArea:F3})";
        }

        #region Equatable Support
        public override bool Equals(object? other)
        {
            if (ReferenceEquals(this, other))
                return true;

            if (other is null || GetType() != other.GetType())
                return false;

            return Equals((RegionLayoutResult)other);
        }

        public bool Equals(RegionLayoutResult? other)
        {
            if (other is null)
                return false;

            if (ReferenceEquals(this, other))
                return true;

            // All four fields must match, Items included.
            MemberwiseSingleObjectComparer comparer = new();

            if (!comparer.Equals(_ItemCount, other._ItemCount)) return false;
            if (!comparer.Equals(_RectangularLayout, other._RectangularLayout)) return false;
            if (!comparer.Equals(_ItemOrigin, other._ItemOrigin)) return false;
            if (!comparer.Equals(_Items, other._Items)) return false;

            return true;
        }

        /// <summary>
        /// The hash covers ItemCount, RectangularLayout and ItemOrigin but not Items, so results
        /// that differ only in their items share a hash, and results that Equals accepts still hash
        /// the same. Null fields contribute 0.
        /// </summary>
        public override int GetHashCode()
        {
            if (_hashCodeCache is not null)
                return _hashCodeCache.Value;

            _hashCodeCache = HashCodeCreator.Create(
                _ItemCount?.GetHashCode() ?? 0,
                _RectangularLayout?.GetHashCode() ?? 0,
                _ItemOrigin?.GetHashCode() ?? 0
                );
            return _hashCodeCache.Value;
        }
        #endregion
    }
}
