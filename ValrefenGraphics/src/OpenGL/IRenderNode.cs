/*
 * A node with a settable parent that yields render context settings per mode.
 */
namespace Valrefen.Graphics.OpenGL;

public interface IRenderNode
{
    IRenderNode Parent { get; set; }

    RenderContextSettings get_RenderContextSettings(RenderContextSettings.Mode mode);
}
