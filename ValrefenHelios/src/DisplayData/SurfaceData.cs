/*
 * Reads one surface record from a binary display stream and expands its indexed vertex data into
 * triangles. The constructor reads the record in order (name, layer and texture fields, two
 * counts, indices, positions, colors and, for textured surfaces only, texture coordinates) and
 * leaves the reader at the next record. CreateTriangles looks up each attribute through the same
 * indices.
 */
using Valrefen.Core;
using System.Collections.Generic;
using System.IO;

namespace Valrefen.Helios.DisplayData
{
    public class SurfaceData
    {
        private string _EntityName;
        private byte _LayerId;
        private ushort _TextureId;
        private ushort _TextureParameters;
        private uint _IndexCount;
        private uint _VertexCount;

        private List<int> _Indices = new List<int>();

        private List<Vector3> _Positions = new List<Vector3>();

        private List<double> _Values = new List<double>();

        private List<Color4> _Colors = new List<Color4>();

        private List<Vector2> _TextureCoordinates = new List<Vector2>();

        public string EntityName
        {
            get { return _EntityName; }
        }

        public byte LayerId
        {
            get { return _LayerId; }
        }

        public ushort TextureId
        {
            get { return _TextureId; }
        }

        public ushort TextureParameters
        {
            get { return _TextureParameters; }
        }

        public uint IndexCount
        {
            get { return _IndexCount; }
        }

        public uint VertexCount
        {
            get { return _VertexCount; }
        }

        public IReadOnlyList<int> Indices
        {
            get { return _Indices; }
        }

        public IReadOnlyList<Vector3> Positions
        {
            get { return _Positions; }
        }

        public IReadOnlyList<double> Values
        {
            get { return _Values; }
        }

        public IReadOnlyList<Color4> Colors
        {
            get { return _Colors; }
        }

        public IReadOnlyList<Vector2> TextureCoordinates
        {
            get { return _TextureCoordinates; }
        }

        /// <summary>
        /// For single-byte names the fixed part is 46 bytes (33+1+2+2+4+4); a textured surface with
        /// 4 vertices and 6 indices then adds 24 + 48 + 48 + 32 = 152 bytes.
        /// </summary>
        public SurfaceData(BinaryReader reader, int lightingChannelCount)
        {
            // Kept exactly as read, with no trimming.
            _EntityName = new string(reader.ReadChars(33));
            _LayerId = reader.ReadByte();
            _TextureId = reader.ReadUInt16();
            _TextureParameters = reader.ReadUInt16();
            _IndexCount = reader.ReadUInt32();
            _VertexCount = reader.ReadUInt32();
            // The uint count is widened to long before subtracting 1, so a count of zero gives -1
            // and the loop reads nothing.
            for (long i = 0; i <= _IndexCount - 1L; i++)
            {
                _Indices.Add((int)reader.ReadUInt32());
            }

            for (long i = 0; i <= _VertexCount - 1L; i++)
            {
                _Positions.Add(new Vector3(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle()));
            }

            for (long i = 0; i <= _VertexCount - 1L; i++)
            {
                // One RGB triple per vertex; alpha is not stored and is fixed at 1.
                _Colors.Add(new Color4(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), 1));
            }

            // Texture coordinates are in the record only when TextureId is nonzero; reading them
            // otherwise would consume the next record's bytes.
            if (_TextureId > 0)
            {
                for (long i = 0; i <= _VertexCount - 1L; i++)
                {
                    _TextureCoordinates.Add(new Vector2(reader.ReadSingle(), reader.ReadSingle()));
                }
            }
        }

        public List<Polygon3> CreateTriangles()
        {
            List<Polygon3> polygons = new List<Polygon3>();

            // Takes indices in groups of three, e.g. 0,1,2,2,1,3 gives two triangles sharing an
            // edge; the count must be a multiple of three, or the i + 1 or i + 2 lookup throws
            // ArgumentOutOfRangeException.
            for (var i = 0; i < Indices.Count; i += 3)
            {
                var p = new Vector3[] { Positions[Indices[i]], Positions[Indices[i + 1]], Positions[Indices[i + 2]] };
                // The surface record holds no vertex values, so Values stays empty and the triangles take none.
                var v = Values.Count > 0 ? new double[] { Values[Indices[i]], Values[Indices[i + 1]], Values[Indices[i + 2]] } : null;
                var c = new Color4[] { Colors[Indices[i]], Colors[Indices[i + 1]], Colors[Indices[i + 2]] };
                // Uses the same TextureId test as the constructor, so TextureCoordinates is
                // indexed only when it was filled.
                var t = TextureId > 0 ? new Vector2[] { TextureCoordinates[Indices[i]], TextureCoordinates[Indices[i + 1]], TextureCoordinates[Indices[i + 2]] } : null;
                polygons.Add(new Polygon3(p, v, t, c, false));
            }

            return polygons;
        }
    }
}
