/*
 * Holds an RGB color as doubles; ToColor4 copies it with alpha 1.0.
 */
namespace Valrefen.Core.ValrefenDex {
    public class Color3 {
        public double R { get; set; }
        public double G { get; set; }
        public double B { get; set; }

        public Color4 ToColor4() {
            return new Color4(R, G, B, 1.0);
        }
    }
}
