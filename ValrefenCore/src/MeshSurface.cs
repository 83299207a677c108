using System.ComponentModel;
using System.Runtime.Serialization;
using System.Collections.Immutable;
using Valrefen.Core.Collections;

namespace Valrefen.Core
{
    /// <summary>
    /// Provides information on a 3D mesh surface.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class MeshSurface
    {
        [DataMember(Name = "Polygons")]
        private ImmutableArray<MeshPolygon> _Polygons;

        /// <summary>
        /// Initializes a new instance of the <see cref="MeshSurface"/> class.
        /// </summary>
        public MeshSurface() : this((IEnumerable<MeshPolygon>)null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MeshSurface"/> class.
        /// </summary>
        /// <param name="polygon">The polygon.</param>
        public MeshSurface(MeshPolygon polygon) : this(new[] { polygon })
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MeshSurface"/> class.
        /// </summary>
        /// <param name="polygons">The polygons.</param>
        public MeshSurface(IEnumerable<MeshPolygon> polygons)
        {
            // Null polygons become an empty array, so Polygons is never default; the
            // single-polygon constructor does not check its item for null.
            _Polygons = polygons.EmptyIfNullValrefen().ToImmutableArray();
        }

        /// <summary>
        /// Gets the polygons.
        /// </summary>
        public ImmutableArray<MeshPolygon> Polygons
        {
            get { return _Polygons; }
        }

        /// <summary>
        /// Offsets all indices by the given index offset.
        /// </summary>
        /// <param name="indexOffset">The index offset.</param>
        public MeshSurface Offset(int indexOffset)
        {
            // Every polygon is shifted by the same offset, so the surface stays consistent after
            // its vertices are appended to a shared list.
            return new MeshSurface(Polygons.Select(p => p.Offset(indexOffset)));
        }

        /// <summary>
        /// Reverses the order of indices of all polygons.
        /// </summary>
        public MeshSurface Reverse()
        {
            // Reverses the winding of every polygon, which flips the whole surface; the order of
            // the polygons is left as it is.
            return new MeshSurface(Polygons.Select(p => p.Reverse()));
        }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>
        /// A string that represents the current object.
        /// </returns>
        public override string ToString()
        {
            return _Polygons.ToString();
        }
    }
}
