/*
 * Pairs a surface style with the textures to bind when drawing it; the single-argument constructor
 * keeps the initializer's empty list rather than null.
 */
using System.Collections.Generic;

using Valrefen.Core;

namespace Valrefen.Graphics.OpenGL
{
    public class SurfaceStyleDrawInfo
    {
        public SurfaceStyleDrawInfo(SurfaceStyle style) { Style = style; }
        public SurfaceStyleDrawInfo(SurfaceStyle style, List<TextureDrawInfo> textures) { Style = style;  Textures = textures; }

        public SurfaceStyle Style { get; set; }
        public List<TextureDrawInfo> Textures { get; set; } = new List<TextureDrawInfo>();
    }
}
