/*
 * Holds a material id, an integer surface type, and reflectance and transmittance colors.
 */
namespace Valrefen.Core.ValrefenDex {
    public class Material {
        public int MaterialId { get; set; }
        public int SurfaceType { get; set; }
        public Color3 Reflectance { get; set; }
        public Color3 Transmittance { get; set; }
    }
}
