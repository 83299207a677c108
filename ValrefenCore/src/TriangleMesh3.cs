/*
 * Holds an immutable indexed triangle mesh: node positions, optional per-node values, texture
 * coordinates and colors that share the node index, and a flat index list read three at a time as
 * triangles. Meshes come from the constructors, from concatenating other meshes, or from the
 * nested Builder, which collects corners one call at a time and can merge equal positions. With
 * methods and Transform return shallow copies that share unchanged arrays and drop the cached
 * polygon and surface collections, which are otherwise built lazily from the triangles on first
 * access. Static helpers build ellipsoids by subdividing an icosahedron on the unit sphere and
 * then scaling and moving it.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class TriangleMesh3 : ISurfaceGeometry, IAxisAlignedBoundingBox3, ITriangulatable
    {
        /// <summary>
        /// Shared by every Builder that merges nodes; this comparer decides whether two positions
        /// count as the same node.
        /// </summary>
        private static readonly Vector3SinglePrecisionEqualityComparer Vector3EqualityComparer
            = new Vector3SinglePrecisionEqualityComparer();

        #region Builder

        /// <summary>
        /// Collects triangles one corner at a time: every three consecutive AddTriangleNode calls
        /// form one triangle, and Finish turns the lists into a mesh. An attribute list exists only
        /// when enabled in the constructor, and each enabled list grows in step with Nodes, so a
        /// node's attributes share its index.
        /// </summary>
        public class Builder
        {
            /// <summary>
            /// Null unless node merging was requested; it maps a position to the index of its first
            /// occurrence.
            /// </summary>
            private Dictionary<Vector3, int> NodeIndices;
            private List<Vector3> Nodes;
            private List<double> Values;
            private List<Vector2> TextureCoordinates;
            private List<Color4> Colors;
            private List<int> Indices;

            public Builder(bool optimizeNodes, bool valuesEnabled,
                bool textureCoordinatesEnabled, bool colorsEnabled)
            { Initialize(optimizeNodes, valuesEnabled, textureCoordinatesEnabled, colorsEnabled); }

            private void Initialize(bool optimizeNodes, bool valuesEnabled,
                bool textureCoordinatesEnabled, bool colorsEnabled)
            {
                if (optimizeNodes)
                { NodeIndices = new Dictionary<Vector3, int>(Vector3EqualityComparer); }
                Nodes = new List<Vector3>();
                if (valuesEnabled)
                { Values = new List<double>(); }
                if (textureCoordinatesEnabled)
                { TextureCoordinates = new List<Vector2>(); }
                if (colorsEnabled)
                { Colors = new List<Color4>(); }
                Indices = new List<int>();
            }

            public Builder(bool optimizeNodes, bool valuesEnabled)
            { Initialize(optimizeNodes, valuesEnabled, false, false); }

            /// <summary>
            /// Passes a null texture coordinate and color, and these are stored as null when those
            /// lists are enabled.
            /// </summary>
            public void AddTriangleNode(Vector3 node)
            { AddTriangleNode(node, 0.0, null, null); }

            public void AddTriangleNode(Vector3 node, double value)
            { AddTriangleNode(node, value, null, null); }

            /// <summary>
            /// Without merging, each call appends a new node, so n triangles get 3n nodes. With
            /// merging, a repeated position reuses the existing index, and the value, texture
            /// coordinate and color passed this time are dropped in favor of the first node's.
            /// </summary>
            public void AddTriangleNode(Vector3 node, double value,
                Vector2 textureCoordinate, Color4 color)
            {
                int index;
                if (NodeIndices == null)
                {
                    index = Nodes.Count;
                    AddNode(node, value, textureCoordinate, color);
                }
                else
                {
                    // The -1 passed in is the value the check below treats as meaning the node has
                    // not been added yet.
                    index = NodeIndices.GetValueOrDefaultValrefen(node, -1);

                    if (index < 0)
                    {
                        index = Nodes.Count;
                        NodeIndices[node] = index;
                        AddNode(node, value, textureCoordinate, color);
                    }
                }
                
                // One index is appended per call, whether or not a new node was added.
                Indices.Add(index);
            }

            private void AddNode(Vector3 node, double value, Vector2 textureCoordinate,
                Color4 color)
            {
                Nodes.Add(node);
                // Disabled attribute lists are null and skipped, which keeps each enabled list the
                // same length as Nodes.
                Values?.Add(value);
                TextureCoordinates?.Add(textureCoordinate);
                Colors?.Add(color);
            }

            public TriangleMesh3 Finish()
            {
                // The lists are handed to the constructor, which builds immutable arrays from
                // them; disabled attributes arrive as null.
                TriangleMesh3 result = new TriangleMesh3(null,
                    Nodes, Values, TextureCoordinates, Colors, Indices, null);
                // Clearing the fields makes the builder single-use, because a later
                // AddTriangleNode throws on the null Nodes or Indices list.
                NodeIndices = null;
                Nodes = null;
                Values = null;
                TextureCoordinates = null;
                Colors = null;
                Indices = null;

                return result;
            }
        }

        #endregion Builder

        #region Blob

        /// <summary>
        /// Only these seven fields are data members; the cached polygon and surface collections are
        /// not serialized, so they are rebuilt on first access after deserialization.
        /// </summary>
        [DataMember(Name = "Id")]
        private string _Id;
        [DataMember(Name = "Nodes")]
        private ImmutableArray<Vector3> _Nodes;
        [DataMember(Name = "Values")]
        private ImmutableArray<double> _Values;
        [DataMember(Name = "TextureCoordinates")]
        private ImmutableArray<Vector2> _TextureCoordinates;
        [DataMember(Name = "Colors")]
        private ImmutableArray<Color4> _Colors;
        [DataMember(Name = "Indices")]
        private ImmutableArray<int> _Indices;
        [DataMember(Name = "MaterialId")]
        private string _MaterialId;

        /// <summary>
        /// MemberwiseClone shares the immutable arrays. The cached polygon and surface fields are
        /// cleared on the copy, so they are rebuilt from its own data on first access.
        /// </summary>
        private TriangleMesh3 ShallowCopyWith(Action<TriangleMesh3> action)
        {
            var copy = (TriangleMesh3)MemberwiseClone();
            copy._Polygons = null;
            copy._UnvalidatedPolygons = null;
            copy._UnvalidatedSurfaces = null;
            action(copy);
            return copy;
        }

        #endregion Blob

        #region Constructors

        /// <summary>
        /// Each level's numeric value is the number of subdivision passes CreateEllipsoid runs, and
        /// each pass splits every triangle into four, giving 20 × 4^n faces: for example, Level3
        /// gives 20 × 64 = 1280.
        /// </summary>
        public enum IcosahedronRefinementLevel
        {
            Level0_20Faces,
            Level1_80Faces,
            Level2_320Faces,
            Level3_1280Faces,
            Level4_5120Faces,
            Level5_20480Faces,
            Level6_81920Faces,
            Level7_327680Faces
        }

        /// <summary>
        /// Resolves to the three-argument nodes, indices and material constructor with all nulls,
        /// which gives a mesh with no nodes or triangles.
        /// </summary>
        public TriangleMesh3() : this(null, null, null)
        { }

        public TriangleMesh3(IEnumerable<TriangleMesh3> meshes) : this(meshes, null)
        { }

        /// <summary>
        /// Concatenates meshes into one; Id is left null, and the material comes from the argument
        /// rather than from the inputs.
        /// </summary>
        public TriangleMesh3(IEnumerable<TriangleMesh3> meshes,
            string materialId)
        {
            var nodes = new List<Vector3>();
            var indices = new List<int>();
            var values = new List<double>();
            var texCoords = new List<Vector2>();
            var colors = new List<Color4>();
            _MaterialId = materialId;
            foreach (var mesh in meshes)
            {
                // Each mesh's indices are shifted by the node count so far: if the first mesh had
                // 4 nodes, index 2 of the second mesh becomes 6.
                var offset = nodes.Count;
                indices.AddRange(mesh.Indices.Select(x => x + offset));
                nodes.AddRange(mesh.Nodes);
                // An attribute is kept only if every mesh has it: once one mesh lacks it, the list
                // is set to null and stays null, discarding what earlier meshes added.
                if (mesh.Values.IsNullOrEmptyValrefen())
                { values = null; }
                values?.AddRange(mesh.Values);
                if (mesh.TextureCoordinates.IsNullOrEmptyValrefen())
                { texCoords = null; }
                texCoords?.AddRange(mesh.TextureCoordinates);
                if (mesh.Colors.IsNullOrEmptyValrefen())
                { colors = null; }
                colors?.AddRange(mesh.Colors);
            }
            _Nodes = nodes.ToImmutableArray();
            _Values = values.EmptyIfNullValrefen().ToImmutableArray();
            _Colors = colors.EmptyIfNullValrefen().ToImmutableArray();
            _TextureCoordinates = texCoords.EmptyIfNullValrefen().ToImmutableArray();
            _Indices = indices.ToImmutableArray();
        }

        public TriangleMesh3(IEnumerable<Vector3> nodes, IEnumerable<int> indices) : this(nodes, indices, null)
        { }

        public TriangleMesh3(IEnumerable<Vector3> nodes, IEnumerable<int> indices, string materialId)
            : this(null, nodes, null, null, null, indices, materialId)
        { }

        /// <summary>
        /// Each collection may be null and passes through EmptyIfNullValrefen before becoming an
        /// immutable array. Callers must keep every index inside Nodes and each non-empty attribute
        /// array at least as long as the highest index used, since CreatePolygon reads them
        /// directly by node index.
        /// </summary>
        public TriangleMesh3(string id, IEnumerable<Vector3> nodes, IEnumerable<double> values,
            IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors,
            IEnumerable<int> indices, string materialId)
        {
            _Id = id;
            _Nodes = nodes.EmptyIfNullValrefen().ToImmutableArray();
            _Values = values.EmptyIfNullValrefen().ToImmutableArray();
            _Colors = colors.EmptyIfNullValrefen().ToImmutableArray();
            _TextureCoordinates = textureCoordinates.EmptyIfNullValrefen().ToImmutableArray();
            _Indices = indices.EmptyIfNullValrefen().ToImmutableArray();
            _MaterialId = materialId;
        }

        #endregion Constructors

        #region Properties

        public string Id
        { get { return _Id; } }

        /// <summary>
        /// Each With method returns a modified copy through ShallowCopyWith, leaving this mesh
        /// unchanged.
        /// </summary>
        public TriangleMesh3 WithId(string value)
        { return ShallowCopyWith((copy) => { copy._Id = value; }); }

        ISurfaceGeometry ISurfaceGeometry.WithId(string id) { return WithId(id); }

        public ImmutableArray<Vector3> Nodes
        { get { return _Nodes; } }

        public TriangleMesh3 WithNodes(ImmutableArray<Vector3> value)
        { return ShallowCopyWith((copy) => { copy._Nodes = value; }); }

        public ImmutableArray<double> Values
        { get { return _Values; } }

        public TriangleMesh3 WithValues(ImmutableArray<double> value)
        { return ShallowCopyWith((copy) => { copy._Values = value; }); }

        public ImmutableArray<Vector2> TextureCoordinates
        { get { return _TextureCoordinates; } }

        public TriangleMesh3 WithTextureCoordinates(ImmutableArray<Vector2> value)
        { return ShallowCopyWith((copy) => { copy._TextureCoordinates = value; }); }

        public ImmutableArray<Color4> Colors
        { get { return _Colors; } }

        public TriangleMesh3 WithColors(ImmutableArray<Color4> value)
        { return ShallowCopyWith((copy) => { copy._Colors = value; }); }

        public ImmutableArray<int> Indices
        { get { return _Indices; } }

        public TriangleMesh3 WithIndices(ImmutableArray<int> value)
        { return ShallowCopyWith((copy) => { copy._Indices = value; }); }

        /// <summary>
        /// Integer division means 7 indices give 2 triangles, and the trailing index is ignored.
        /// </summary>
        public int TriangleCount
        { get { return Indices.Length / 3; } }

        public string MaterialId
        { get { return _MaterialId; } }

        public TriangleMesh3 WithMaterialId(string value)
        { return ShallowCopyWith((copy) => { copy._MaterialId = value; }); }

        public IEnumerable<MeshTriangle> Triangles
        { get { return TrianglesEnumerator(); } }

        /// <summary>
        /// Lazy: each enumeration walks Indices again and yields new MeshTriangle values.
        /// </summary>
        private IEnumerable<MeshTriangle> TrianglesEnumerator()
        {
            var triangleCount = TriangleCount;
            for (int i = 0; i < triangleCount; i++)
            {
                int j = i * 3;
                yield return new MeshTriangle(Indices[j], Indices[j + 1], Indices[j + 2]);
            }
        }

        private IEnumerable<Polygon3> _Polygons;
        /// <summary>
        /// Built once and kept as a list; triangles whose polygon fails IsValid are dropped, so the
        /// count can be lower than TriangleCount.
        /// </summary>
        public IEnumerable<Polygon3> Polygons
        { get { return _Polygons ?? (_Polygons = PolygonsEnumerator(true).ToList()); } }

        /// <summary>
        /// Same as Polygons, but Polygon3 is built with node validation off; IsValid still filters
        /// the result, and this list is cached separately.
        /// </summary>
        public IEnumerable<Polygon3> UnvalidatedPolygons
        { get { return _UnvalidatedPolygons ?? (_UnvalidatedPolygons = PolygonsEnumerator(false).ToList()); } }

        private IEnumerable<Polygon3> _UnvalidatedPolygons;
        private IEnumerable<Polygon3> PolygonsEnumerator(bool validateNodes)
        {
            return Triangles.Select((triangle) => CreatePolygon(triangle, validateNodes))
                .Where((polygon) => polygon.IsValid());
        }

        private Polygon3 CreatePolygon(MeshTriangle triangle, bool validateNodes)
        {
            var nodes = new Vector3[]
            {
                Nodes[triangle.V0],
                Nodes[triangle.V1],
                Nodes[triangle.V2]
            };
            // A default or empty attribute array gives null for that polygon, so a mesh-level
            // attribute either reaches every polygon or none.
            var values = Values.IsDefaultOrEmpty ? null : new double[]
            {
                Values[triangle.V0],
                Values[triangle.V1],
                Values[triangle.V2]
            };
            var texCoords = TextureCoordinates.IsDefaultOrEmpty ? null : new Vector2[]
            {
                TextureCoordinates[triangle.V0],
                TextureCoordinates[triangle.V1],
                TextureCoordinates[triangle.V2],
            };
            var colors = Colors.IsDefaultOrEmpty ? null : new Color4[]
            {
                Colors[triangle.V0],
                Colors[triangle.V1],
                Colors[triangle.V2],
            };
            return new Polygon3(nodes, values, texCoords, colors, validateNodes);
        }

        /// <summary>
        /// Not cached: each enumeration creates new Surface3 objects, though the polygons behind
        /// them come from the cached list.
        /// </summary>
        public IEnumerable<Surface3> Surfaces
        { get { return SurfacesEnumerator(); } }

        private IEnumerable<Surface3> SurfacesEnumerator()
        {
            return Polygons.Select((polygon) => new Surface3(polygon, MaterialId));
        }

        private IEnumerable<Surface3> _UnvalidatedSurfaces;

        /// <summary>
        /// The cached value is the Select query, not its results, so each enumeration still creates
        /// new Surface3 objects over the cached unvalidated polygons.
        /// </summary>
        public IEnumerable<Surface3> UnvalidatedSurfaces
        { get { return _UnvalidatedSurfaces ?? (_UnvalidatedSurfaces = UnvalidatedSurfacesEnumerator()); } }

        private IEnumerable<Surface3> UnvalidatedSurfacesEnumerator()
        {
            return UnvalidatedPolygons.Select((polygon) => new Surface3(polygon, MaterialId));
        }

        #endregion Properties

        #region Transformation

        /// <summary>
        /// Only node positions change; values, texture coordinates, colors and indices are shared
        /// with the new mesh, whose polygon caches start empty.
        /// </summary>
        public TriangleMesh3 Transform(Transform3 transformation)
        { return WithNodes(Nodes.Select(x => x.Transform(transformation)).ToImmutableArray()); }

        ISurfaceGeometry ISurfaceGeometry.Transform(Transform3 transformation)
        { return Transform_ISurfaceGeometry(transformation); }

        public ISurfaceGeometry Transform_ISurfaceGeometry(Transform3 transformation)
        { return Transform(transformation); }

        #endregion Transformation

        /// <summary>
        /// Recomputed on every access from all nodes, including nodes that no triangle refers to.
        /// </summary>
        public AxisAlignedBoundingBox3 BoundingBox
        { get { return new AxisAlignedBoundingBox3(_Nodes); } }

        /// <summary>
        /// The mesh is already made of triangles, so it is its own only result.
        /// </summary>
        public IEnumerable<TriangleMesh3> Triangulate()
        { yield return this; }

        public SurfaceGeometryType Type
        { get { return SurfaceGeometryType.TriangleMesh3; } }

        /// <summary>
        /// A default (uninitialized) array also counts as empty, and so does a mesh with nodes but
        /// no indices.
        /// </summary>
        public bool IsEmpty
        { get { return Nodes.IsDefaultOrEmpty || Indices.IsDefaultOrEmpty; } }

        public override string ToString()
        { return $"Nodes = {Nodes.Length}, Triangles = {TriangleCount}, Material = {MaterialId}"; }

        #region Conversion

        /// <summary>
        /// Produces one line string per valid polygon, built from the cached Polygons.
        /// </summary>
        public IEnumerable<LineString3> ToLineStrings()
        { return Polygons.Select((x) => x.ToLineString()); }

        #endregion Conversion

        #region Ellipsoid creation

        public static TriangleMesh3 CreateEllipsoid(Vector3 size, Vector3 center)
        {
            // Uses two subdivision passes by default, giving 320 triangles.
            return CreateEllipsoid(size, center, IcosahedronRefinementLevel.Level2_320Faces);
        }

        public static TriangleMesh3 CreateEllipsoid(Vector3 size, Vector3 center,
            IcosahedronRefinementLevel refinementLevel)
        {
            var icosahedronMesh = CreateUnitIcosahedronMesh(
                CreateUnitIcosahedronVertices());
            // Refinement runs before the transform because RefineIcosahedron relies on the
            // vertices lying on the unit sphere.
            for (int i = 1; i <= (int)refinementLevel; i++)
            { icosahedronMesh = RefineIcosahedron(icosahedronMesh); }

            // The mesh approximates the unit sphere, so scaling by half the size makes size the
            // full extent on each axis: size (4, 2, 2) gives semi-axes 2, 1 and 1.
            icosahedronMesh = icosahedronMesh.Transform(Transform3.CreateScalingTranslation(
                size / 2.0, center));
            return icosahedronMesh;
        }

        private static List<Vector3> CreateUnitIcosahedronVertices()
        {
            // phi is the golden ratio, and the twelve vertices are the cyclic permutations of (0,
            // ±1, ±phi), normalized onto the unit sphere.
            var phi = (1 + Math.Sqrt(5)) / 2;

            // List position is the vertex index that CreateUnitIcosahedronMesh refers to, so this
            // order cannot change without rewriting that index table.
            var vertices = new List<Vector3>(12);
            vertices.Add(new Vector3(-1, phi, 0).Unit());
            vertices.Add(new Vector3(1, phi, 0).Unit());
            vertices.Add(new Vector3(-1, -phi, 0).Unit());
            vertices.Add(new Vector3(1, -phi, 0).Unit());
            vertices.Add(new Vector3(0, -1, phi).Unit());
            vertices.Add(new Vector3(0, 1, phi).Unit());
            vertices.Add(new Vector3(0, -1, -phi).Unit());
            vertices.Add(new Vector3(0, 1, -phi).Unit());
            vertices.Add(new Vector3(phi, 0, -1).Unit());
            vertices.Add(new Vector3(phi, 0, 1).Unit());
            vertices.Add(new Vector3(-phi, 0, -1).Unit());
            vertices.Add(new Vector3(-phi, 0, 1).Unit());
            return vertices;
        }

        private static TriangleMesh3 CreateUnitIcosahedronMesh(IEnumerable<Vector3> nodes)
        {
            // Twenty faces of three indices: the first five fan around vertex 0, the last group of
            // five starting with vertex 3 fans around its opposite vertex 3, and ten faces lie
            // between them.
            var indices = new List<int>(60);
            indices.AddRange(new int[] { 0, 11, 5 });
            indices.AddRange(new int[] { 0, 5, 1 });
            indices.AddRange(new int[] { 0, 1, 7 });
            indices.AddRange(new int[] { 0, 7, 10 });
            indices.AddRange(new int[] { 0, 10, 11 });
            indices.AddRange(new int[] { 1, 5, 9 });
            indices.AddRange(new int[] { 5, 11, 4 });
            indices.AddRange(new int[] { 11, 10, 2 });
            indices.AddRange(new int[] { 10, 7, 6 });
            indices.AddRange(new int[] { 7, 1, 8 });
            indices.AddRange(new int[] { 3, 9, 4 });
            indices.AddRange(new int[] { 3, 4, 2 });
            indices.AddRange(new int[] { 3, 2, 6 });
            indices.AddRange(new int[] { 3, 6, 8 });
            indices.AddRange(new int[] { 3, 8, 9 });
            indices.AddRange(new int[] { 4, 9, 5 });
            indices.AddRange(new int[] { 2, 4, 11 });
            indices.AddRange(new int[] { 6, 2, 10 });
            indices.AddRange(new int[] { 8, 6, 7 });
            indices.AddRange(new int[] { 9, 8, 1 });
            return new TriangleMesh3(nodes, indices);
        }

        private static TriangleMesh3 RefineIcosahedron(TriangleMesh3 icosahedron)
        {
            // With no node merging, every output triangle gets three nodes of its own, so after
            // one pass from the icosahedron there are 80 triangles and 240 nodes.
            var builder = new TriangleMesh3.Builder(false, false, false, false);
            foreach (var triangle in icosahedron.Triangles)
            {
                var a = icosahedron.Nodes[triangle.V0];
                var b = icosahedron.Nodes[triangle.V1];
                var c = icosahedron.Nodes[triangle.V2];

                // Edge midpoints are normalized so the new vertices lie on the unit sphere and the
                // mesh rounds out with each pass.
                var ab = Vector3.MidPoint(a, b).Unit();
                var bc = Vector3.MidPoint(b, c).Unit();
                var ca = Vector3.MidPoint(c, a).Unit();

                // The center triangle comes first, then the three corner triangles, each listed in
                // the same a-to-b-to-c rotation as the input, which keeps the winding.
                builder.AddTriangleNode(ab);
                builder.AddTriangleNode(bc);
                builder.AddTriangleNode(ca);

                builder.AddTriangleNode(a);
                builder.AddTriangleNode(ab);
                builder.AddTriangleNode(ca);

                builder.AddTriangleNode(b);
                builder.AddTriangleNode(bc);
                builder.AddTriangleNode(ab);

                builder.AddTriangleNode(c);
                builder.AddTriangleNode(ca);
                builder.AddTriangleNode(bc);
            }

            // The returned mesh has no attributes, Id or material.
            return builder.Finish();
        }

        #endregion Ellipsoid creation
    }
}
