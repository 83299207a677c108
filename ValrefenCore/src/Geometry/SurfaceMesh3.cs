using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// Surfaces that share one list of nodes; each mesh surface's polygons hold indices into it,
    /// the first polygon being the boundary and the rest openings.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class SurfaceMesh3 : ISurfaceGeometry, IAxisAlignedBoundingBox3, ITriangulatable
    {
        [DataMember(Name = "Id")]
        private string _Id;

        [DataMember(Name = "Nodes")]
        private ImmutableArray<Vector3> _Nodes;

        [DataMember(Name = "MeshSurfaces")]
        private ImmutableArray<MeshSurface> _MeshSurfaces;

        private ImmutableArray<Surface3> _Surfaces;

        public SurfaceMesh3()
            : this(null, null)
        {
        }

        public SurfaceMesh3(IEnumerable<Vector3> nodes, IEnumerable<MeshSurface> meshSurfaces)
        {
            _Nodes = nodes.EmptyIfNullValrefen().ToImmutableArray();
            _MeshSurfaces = meshSurfaces.EmptyIfNullValrefen().ToImmutableArray();
        }

        public string Id => _Id;

        public SurfaceMesh3 WithId(string value)
        {
            var copy = (SurfaceMesh3)MemberwiseClone();
            copy._Id = value;
            return copy;
        }

        ISurfaceGeometry ISurfaceGeometry.WithId(string id) => WithId(id);

        public IEnumerable<Surface3> Surfaces
        {
            get
            {
                if (_Surfaces.IsDefault)
                    _Surfaces = _MeshSurfaces.EmptyIfNullValrefen()
                        .Select(s => new Surface3(s.Polygons.Select(p => new Polygon3(p.Indices.Select(i => _Nodes[i])))).WithId(_Id))
                        .ToImmutableArray();
                return _Surfaces;
            }
        }

        public SurfaceGeometryType Type => SurfaceGeometryType.SurfaceMesh3;

        public bool IsEmpty => _Nodes.IsDefaultOrEmpty || _MeshSurfaces.IsDefaultOrEmpty;

        public AxisAlignedBoundingBox3 BoundingBox => new AxisAlignedBoundingBox3(_Nodes.EmptyIfNullValrefen());

        public SurfaceMesh3 Transform(Transform3 transformation) =>
            new SurfaceMesh3(_Nodes.Select(n => n.Transform(transformation)), _MeshSurfaces).WithId(_Id);

        ISurfaceGeometry ISurfaceGeometry.Transform(Transform3 transformation) => Transform(transformation);

        public SurfaceMesh3 Reverse() => new SurfaceMesh3(_Nodes, _MeshSurfaces.Select(s => s.Reverse())).WithId(_Id);

        public IEnumerable<TriangleMesh3> Triangulate() => Surfaces.SelectMany(s => s.Triangulate());

        /// <summary>
        /// An axis-aligned box of the given size around center, with faces pointing outward.
        /// </summary>
        public static SurfaceMesh3 CreateCuboid(Vector3 size, Vector3 center)
        {
            Vector3 h = size / 2;
            return CreateCuboid(new[]
            {
                center + new Vector3(-h.X, -h.Y, -h.Z),
                center + new Vector3(-h.X, h.Y, -h.Z),
                center + new Vector3(h.X, h.Y, -h.Z),
                center + new Vector3(h.X, -h.Y, -h.Z),
                center + new Vector3(-h.X, -h.Y, h.Z),
                center + new Vector3(h.X, -h.Y, h.Z),
                center + new Vector3(h.X, h.Y, h.Z),
                center + new Vector3(-h.X, h.Y, h.Z)
            });
        }

        /// <summary>
        /// A hexahedron from eight corners: corners 0 to 3 are one face, wound to face outward,
        /// and corners 4 to 7 the opposite face, starting opposite corner 0 and running the other
        /// way round, so corner 4 faces corner 0, 5 faces 3, 6 faces 2 and 7 faces 1.
        /// </summary>
        public static SurfaceMesh3 CreateCuboid(Vector3[] corners)
        {
            int[][] faces =
            [
                [0, 1, 2, 3],
                [4, 5, 6, 7],
                [1, 0, 4, 7],
                [2, 1, 7, 6],
                [3, 2, 6, 5],
                [0, 3, 5, 4]
            ];
            return new SurfaceMesh3(corners, faces.Select(f => new MeshSurface(new MeshPolygon(f))));
        }

        /// <summary>
        /// A closed cylinder of the given length around center, whose cross-section is the ellipse
        /// with semi-axes radiusA and radiusB; its axis is radiusA × radiusB. Each quarter of the
        /// ellipse gets segmentsPerQuadrant straight sides.
        /// </summary>
        public static SurfaceMesh3 CreateEllipticalCylinder(Vector3 center, Vector3 radiusA, Vector3 radiusB, double length, int segmentsPerQuadrant)
        {
            int count = 4 * Math.Max(1, segmentsPerQuadrant);
            Vector3 halfAxis = Vector3.CrossProduct(radiusA, radiusB).WithMagnitude(length / 2);
            var nodes = new List<Vector3>();
            for (int i = 0; i < count; i++)
            {
                double angle = 2 * Math.PI * i / count;
                Vector3 rim = center + (radiusA * Math.Cos(angle)) + (radiusB * Math.Sin(angle));
                nodes.Add(rim - halfAxis);
                nodes.Add(rim + halfAxis);
            }
            var surfaces = new List<MeshSurface>
            {
                new MeshSurface(new MeshPolygon(Enumerable.Range(0, count).Select(i => 2 * i).Reverse())),
                new MeshSurface(new MeshPolygon(Enumerable.Range(0, count).Select(i => (2 * i) + 1)))
            };
            for (int i = 0; i < count; i++)
            {
                int next = (i + 1) % count;
                surfaces.Add(new MeshSurface(new MeshPolygon(new[] { 2 * i, 2 * next, (2 * next) + 1, (2 * i) + 1 })));
            }
            return new SurfaceMesh3(nodes, surfaces);
        }
    }
}
