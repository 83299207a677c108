/*
 * Loads a binary display file into one flat list of triangles. Parse reads the header first
 * because it supplies the opaque surface count and the active lighting channel count, then reads
 * that many surface records back to back and appends each record's triangles.
 */
using Valrefen.Core;
using System.Collections.Generic;
using System.IO;

namespace Valrefen.Helios.DisplayData
{
    public class DisplayData
    {
        /// <summary>
        /// Parse appends here, so a second call adds to the triangles from earlier calls.
        /// </summary>
        private List<Polygon3> _Polygons = new List<Polygon3>();

        public IReadOnlyList<Polygon3> Polygons
        {
            get { return _Polygons; }
        }

        public void Parse(string filepath)
        {
            using (BinaryReader reader = new BinaryReader(File.Open(filepath, FileMode.Open, FileAccess.Read)))
            {
                HeaderData header = new HeaderData(reader);
                // The uint count is widened to long before subtracting 1, so a count of zero gives
                // -1 and no surfaces are read.
                for (long surfaceIndex = 0; surfaceIndex <= header.OpaqueSurfaceCount - 1L; surfaceIndex++)
                {
                    SurfaceData surface = new SurfaceData(reader, header.ActiveLightingChannelCount);
                    _Polygons.AddRange(surface.CreateTriangles());
                }
            }
        }
    }
}
