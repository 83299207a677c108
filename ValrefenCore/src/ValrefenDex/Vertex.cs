/*
 * Holds one vertex as plain numbers, a position and texture coordinates, and packs them into
 * vectors on request.
 */
using Valrefen.Core;

namespace Valrefen.Core.ValrefenDex {
    public class Vertex {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public double U { get; set; }
        public double V { get; set; }

        /// <summary>
        /// Each call builds a new vector from the current X, Y and Z values.
        /// </summary>
        public Vector3 Position() {
            return new Vector3(X, Y, Z);
        }

        public Vector2 TextureCoordinate() {
            return new Vector2(U, V);
        }
    }
}
