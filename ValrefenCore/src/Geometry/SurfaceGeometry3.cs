/*
 * Groups surface geometries of any kind, including nested collections, into one geometry that can
 * itself be nested. Null items are dropped when it is built. Surfaces, emptiness, transforms and
 * triangulation are all passed on to the items. Only the bounding box is cached.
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
    /// A collection of surface geometries of any kind, itself usable as one geometry.
    /// </summary>
    [DataContract(Namespace = "")]
    [KnownType(typeof(Surface3)), KnownType(typeof(Region3)), KnownType(typeof(SurfaceMesh3)), KnownType(typeof(TriangleMesh3))]
    [ImmutableObject(true)]
    public class SurfaceGeometry3 : ISurfaceGeometry, IAxisAlignedBoundingBox3, ITriangulatable
    {
        [DataMember(Name = "Id")]
        private string _Id;

        [DataMember(Name = "Items")]
        private ImmutableArray<ISurfaceGeometry> _Items;

        private AxisAlignedBoundingBox3 _BoundingBox = null;

        public SurfaceGeometry3()
            : this(null)
        {
        }

        public SurfaceGeometry3(IEnumerable<ISurfaceGeometry> items)
        {
            // A null sequence gives an empty collection, and null entries are removed, so later
            // members can call into every item without a check.
            _Items = items.EmptyIfNullValrefen().WhereNotNullValrefen().ToImmutableArray();
        }

        public string Id => _Id;

        public SurfaceGeometry3 WithId(string value)
        {
            // The clone shares the item array and any cached bounding box, since only the id
            // changes.
            var copy = (SurfaceGeometry3)MemberwiseClone();
            copy._Id = value;
            return copy;
        }

        ISurfaceGeometry ISurfaceGeometry.WithId(string id) => WithId(id);

        public ImmutableArray<ISurfaceGeometry> Items => _Items;

        /// <summary>
        /// The items with every nested collection replaced by its own items, depth first.
        /// </summary>
        public IEnumerable<ISurfaceGeometry> AllItems() =>
            _Items.EmptyIfNullValrefen().SelectMany(item => item is SurfaceGeometry3 collection ? collection.AllItems() : new[] { item });

        public IEnumerable<Surface3> Surfaces => _Items.EmptyIfNullValrefen().SelectMany(item => item.Surfaces);

        public SurfaceGeometryType Type => SurfaceGeometryType.SurfaceGeometry3;

        /// <summary>
        /// A collection with no items, or with only empty items, counts as empty.
        /// </summary>
        public bool IsEmpty => _Items.IsDefaultOrEmpty || _Items.All(item => item.IsEmpty);

        /// <summary>
        /// Empty items are left out, so they do not widen the box.
        /// </summary>
        public AxisAlignedBoundingBox3 BoundingBox => _BoundingBox ??= new AxisAlignedBoundingBox3(_Items.EmptyIfNullValrefen().Where(item => !item.IsEmpty));

        /// <summary>
        /// A new collection is built, so its bounding box is recomputed; the id is carried over.
        /// </summary>
        ISurfaceGeometry ISurfaceGeometry.Transform(Transform3 transformation) =>
            new SurfaceGeometry3(_Items.EmptyIfNullValrefen().Select(item => item.Transform(transformation))).WithId(_Id);

        /// <summary>
        /// One item may give several meshes, for example a nested collection, so the results are
        /// flattened.
        /// </summary>
        public IEnumerable<TriangleMesh3> Triangulate() => _Items.EmptyIfNullValrefen().SelectMany(item => item.Triangulate());
    }
}
