namespace Valrefen.Graphics.OpenGL;

/// <summary>
/// Describes which type to use to draw primitives
/// </summary>
public enum PrimitiveMode
{
    /// <summary>
    /// Primitive kinds a draw call can emit.
    /// </summary>
    Triangles,
    Quads,
    LineStrips,
    Lines,
}
