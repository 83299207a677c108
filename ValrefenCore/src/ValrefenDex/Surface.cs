/*
 * Converts a surface into a Surface3. The first Polygon3 is built from the vertex positions and
 * texture coordinates with node validation on, and each hole adds one more Polygon3 after it. A
 * null Holes list adds none, and MaterialId is passed as its decimal string.
 */
using System.Collections.Generic;
using System.Linq;
using Valrefen.Core;

namespace Valrefen.Core.ValrefenDex {
    public class Surface {
        public int MaterialId { get; set; }
        public List<Vertex> Vertices { get; set; }
        public List<SurfaceHole> Holes { get; set; }

        public Surface3 ToSurface3() {
            List<Polygon3> surfaces = new List<Polygon3>();
            surfaces.Add(new Polygon3(Vertices.Select(x => x.Position()), values: null, textureCoordinates: Vertices.Select(x => x.TextureCoordinate()), colors: null, validateNodes: true));
            if (Holes is not null) {
                surfaces.AddRange(Holes.Select(x => x.ToPolygon3()));
            }
            return new Surface3(surfaces, MaterialId.ToString());
        }
    }
}
