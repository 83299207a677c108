/*
 * Pairs a texture id with the sampler uniform it binds to; the one-argument constructor uses -1
 * for no uniform location.
 */
namespace Valrefen.Graphics.OpenGL
{
    public class TextureDrawInfo
    {
        public TextureDrawInfo(int textureId) : this(textureId, -1) { }
        public TextureDrawInfo(int textureId, int uniformLocation)
        { 
            TextureId = textureId;
            UniformLocation = uniformLocation;
        }

        public int TextureId { get; set; }
        public int UniformLocation { get; set; }
    }
}
