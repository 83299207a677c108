/*
 * Stipple sizes run from Largest at zero to Smallest at four; None is minus one.
 */
using System;

namespace Valrefen.Graphics.OpenGL;

[Flags]
public enum PolygonStippleSize
{
    None = -1,
    Largest = 0,
    Large = 1,
    Medium = 2,
    Small = 3,
    Smallest = 4,
}
