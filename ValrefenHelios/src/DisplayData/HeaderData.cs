/*
 * Reads the fixed header at the start of a binary display file: a schema string, the scene
 * bounding box, per-category surface, index and vertex counts, block offsets, two small counts and
 * two 64-entry channel tables. The constructor pulls every value in one pass, so the object is
 * complete once built, and the reader is left just past the header, where DisplayData starts
 * reading surface records.
 */
using Valrefen.Core;
using System.Collections.Generic;
using System.IO;

namespace Valrefen.Helios.DisplayData
{
    public class HeaderData
    {
        /// <summary>
        /// Exactly 10 characters decoded by the reader's encoding, kept untrimmed.
        /// </summary>
        private string _Schema;
        /// <summary>
        /// Built from a maximum corner and a minimum corner, read in that order.
        /// </summary>
        private AxisAlignedBoundingBox3 _BoundingBox;
        /// <summary>
        /// Counts for the four surface categories (opaque, texture, placeholder, transparent)
        /// follow as surface, index and vertex triples, each an unsigned 32-bit value.
        /// </summary>
        private uint _OpaqueSurfaceCount;
        private uint _OpaqueSurfaceIndexCount;
        private uint _OpaqueSurfaceVertexCount;
        private uint _TextureSurfaceCount;
        private uint _TextureSurfaceIndexCount;
        private uint _TextureSurfaceVertexCount;
        private uint _PlaceHolderSurfaceCount;
        private uint _PlaceHolderSurfaceIndexCount;
        private uint _PlaceHolderSurfaceVertexCount;
        private uint _TransparentSurfaceCount;
        private uint _TransparentSurfaceIndexCount;
        private uint _TransparentSurfaceVertexCount;
        /// <summary>
        /// Block offsets are signed 32-bit values; the constructor stores them and reads on
        /// sequentially without seeking to them.
        /// </summary>
        private int _OpaqueSurfaceBlockOffset;
        private int _TextureSurfaceBlockOffset;
        private int _PlaceHolderSurfaceBlockOffset;
        private int _TransparentSurfaceBlockOffset;
        private int _TextureMapsBlockOffset;
        /// <summary>
        /// Read as an unsigned 16-bit value; DisplayData passes it to every SurfaceData it builds.
        /// </summary>
        private ushort _ActiveLightingChannelCount;
        private ushort _TextureCount;

        /// <summary>
        /// Filled once by the constructor with exactly 64 Int16 values in file order.
        /// </summary>
        private List<short> _LightingChannelIds = new List<short>();

        /// <summary>
        /// Also exactly 64 Int16 values, read right after LightingChannelIds.
        /// </summary>
        private List<short> _ChannelMap = new List<short>();

        private const int ChannelCount = 64;

        public string Schema
        {
            get { return _Schema; }
        }

        public AxisAlignedBoundingBox3 BoundingBox
        {
            get { return _BoundingBox; }
        }

        public uint OpaqueSurfaceCount
        {
            get { return _OpaqueSurfaceCount; }
        }

        public uint OpaqueSurfaceIndexCount
        {
            get { return _OpaqueSurfaceIndexCount; }
        }

        public uint OpaqueSurfaceVertexCount
        {
            get { return _OpaqueSurfaceVertexCount; }
        }

        public uint TextureSurfaceCount
        {
            get { return _TextureSurfaceCount; }
        }

        public uint TextureSurfaceIndexCount
        {
            get { return _TextureSurfaceIndexCount; }
        }

        public uint TextureSurfaceVertexCount
        {
            get { return _TextureSurfaceVertexCount; }
        }

        public uint PlaceHolderSurfaceCount
        {
            get { return _PlaceHolderSurfaceCount; }
        }

        public uint PlaceHolderSurfaceIndexCount
        {
            get { return _PlaceHolderSurfaceIndexCount; }
        }

        public uint PlaceHolderSurfaceVertexCount
        {
            get { return _PlaceHolderSurfaceVertexCount; }
        }

        public uint TransparentSurfaceCount
        {
            get { return _TransparentSurfaceCount; }
        }

        public uint TransparentSurfaceIndexCount
        {
            get { return _TransparentSurfaceIndexCount; }
        }

        public uint TransparentSurfaceVertexCount
        {
            get { return _TransparentSurfaceVertexCount; }
        }

        public int OpaqueSurfaceBlockOffset
        {
            get { return _OpaqueSurfaceBlockOffset; }
        }

        public int TextureSurfaceBlockOffset
        {
            get { return _TextureSurfaceBlockOffset; }
        }

        public int PlaceHolderSurfaceBlockOffset
        {
            get { return _PlaceHolderSurfaceBlockOffset; }
        }

        public int TransparentSurfaceBlockOffset
        {
            get { return _TransparentSurfaceBlockOffset; }
        }

        public int TextureMapsBlockOffset
        {
            get { return _TextureMapsBlockOffset; }
        }

        public ushort ActiveLightingChannelCount
        {
            get { return _ActiveLightingChannelCount; }
        }

        public ushort TextureCount
        {
            get { return _TextureCount; }
        }

        public IReadOnlyList<short> LightingChannelIds
        {
            get { return _LightingChannelIds; }
        }

        public IReadOnlyList<short> ChannelMap
        {
            get { return _ChannelMap; }
        }

        /// <summary>
        /// Each read advances the stream, so the statement order here is the file layout: moving or
        /// dropping one read shifts every later field. After the schema characters the header takes
        /// 376 bytes: six doubles (48), twelve counts (48), five offsets (20), two ushorts (4) and
        /// two tables of 64 shorts (128 each). A stream that ends early makes BinaryReader throw
        /// EndOfStreamException.
        /// </summary>
        public HeaderData(BinaryReader reader)
        {
            _Schema = new string(reader.ReadChars(10));
            // The file stores the maximum corner first, so pMax is read before pMin, and the two
            // are then passed as (pMin, pMax).
            Vector3 pMax = new Vector3(reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble());
            Vector3 pMin = new Vector3(reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble());
            _BoundingBox = new AxisAlignedBoundingBox3(pMin, pMax);
            _OpaqueSurfaceCount = reader.ReadUInt32();
            _OpaqueSurfaceIndexCount = reader.ReadUInt32();
            _OpaqueSurfaceVertexCount = reader.ReadUInt32();
            _TextureSurfaceCount = reader.ReadUInt32();
            _TextureSurfaceIndexCount = reader.ReadUInt32();
            _TextureSurfaceVertexCount = reader.ReadUInt32();
            _PlaceHolderSurfaceCount = reader.ReadUInt32();
            _PlaceHolderSurfaceIndexCount = reader.ReadUInt32();
            _PlaceHolderSurfaceVertexCount = reader.ReadUInt32();
            _TransparentSurfaceCount = reader.ReadUInt32();
            _TransparentSurfaceIndexCount = reader.ReadUInt32();
            _TransparentSurfaceVertexCount = reader.ReadUInt32();
            _OpaqueSurfaceBlockOffset = reader.ReadInt32();
            _TextureSurfaceBlockOffset = reader.ReadInt32();
            _PlaceHolderSurfaceBlockOffset = reader.ReadInt32();
            _TransparentSurfaceBlockOffset = reader.ReadInt32();
            _TextureMapsBlockOffset = reader.ReadInt32();
            _ActiveLightingChannelCount = reader.ReadUInt16();
            _TextureCount = reader.ReadUInt16();

            // Always 64 entries whatever ActiveLightingChannelCount says, so the table size is
            // fixed even when fewer channels are active.
            for (var i = 0; i <= 63; i++)
            {
                _LightingChannelIds.Add(reader.ReadInt16());
            }

            for (var i = 0; i <= 63; i++)
            {
                _ChannelMap.Add(reader.ReadInt16());
            }
        }
    }
}
