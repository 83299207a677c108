/*
 * Turns a hole's vertex list into a validated Polygon3 that carries positions and texture
 * coordinates but no values or colors.
 */
using System.Collections.Generic;
using System.Linq;
using Valrefen.Core;

namespace Valrefen.Core.ValrefenDex {
    public class SurfaceHole {
        public List<Vertex> Vertices { get; set; }

        public Polygon3 ToPolygon3() {
            // Vertices must be set, because Select throws on a null list.
            return new Polygon3(Vertices.Select(x => x.Position()), values: null, textureCoordinates: Vertices.Select(x => x.TextureCoordinate()), colors: null, validateNodes: true);
        }
    }
}
