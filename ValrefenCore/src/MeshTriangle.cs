using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// Provides information of a 3D mesh triangle.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class MeshTriangle
    {
        [DataMember(Name = "Vertices")]
        private readonly ImmutableArray<int> _Vertices;

        /// <summary>
        /// Initializes a new instance of the <see cref="MeshTriangle"/> class.
        /// </summary>
        /// <param name="v0">The 1st vertex.</param>
        /// <param name="v1">The 2nd vertex.</param>
        /// <param name="v2">The 3rd vertex.</param>
        public MeshTriangle(int v0, int v1, int v2)
        {
            // The array always holds exactly three entries, which is what V0, V1 and V2 index
            // into.
            _Vertices = new[] { v0, v1, v2 }.ToImmutableArray();
        }

        /// <summary>
        /// Gets the vertex indices.
        /// </summary>
        public ImmutableArray<int> Vertices
        {
            get { return _Vertices; }
        }

        /// <summary>
        /// Gets the index of the 1st vertex.
        /// </summary>
        public int V0
        {
            // Index 0, 1 or 2 always exists for a constructed instance; a deserialized instance
            // could have a default array, and these accessors would then throw.
            get { return _Vertices[0]; }
        }

        /// <summary>
        /// Gets the index of the 2nd vertex.
        /// </summary>
        public int V1
        {
            get { return _Vertices[1]; }
        }

        /// <summary>
        /// Gets the index of the 3rd vertex.
        /// </summary>
        public int V2
        {
            get { return _Vertices[2]; }
        }
    }
}
