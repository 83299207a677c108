/*
 * Combinable stipple pattern bits; None is zero and each other member is one bit.
 */
using System;

namespace Valrefen.Graphics.OpenGL;

[Flags]
public enum PolygonStipplePattern
{
    None = 0x0,
    Dither = 0x1,
    Horizontal = 0x2,
    Vertical = 0x4,
    DiagonalUp = 0x8,
    DiagonalDown = 0x10,
}
