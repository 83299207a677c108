/*
 * Shader program kinds for surface fill, edges, textures, lines and text.
 */
namespace Valrefen.Graphics.OpenGL;

public enum ShaderProgramType
{
    SurfaceFill,
    SurfaceEdgeBasic,
    SurfaceEdgePattern,
    SurfaceTexture,
    LineBasic,
    LinePattern,
    Text,
}
