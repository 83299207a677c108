/*
 * Vertex attribute slot numbers; aliases share slots, so LineColor, TextColor and EdgeColor all
 * equal ForeColor (3).
 */
namespace Valrefen.Graphics.OpenGL;

public enum VertexAttribute
{
    Position = 0,
    Texture = 1,
    Normal = 2,
    ForeColor = 3,
    BackColor = 4,
    LineColor = 3,
    TextColor = 3,
    EdgeColor = 3,
    FillColor = 4,
    EdgeFlag = 5,
    LineLength = 6,
    PreviousPosition = 7,
    BasePosition = 8
}
