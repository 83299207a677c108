/*
 * Two enums naming three horizontal and three vertical placements.
 */
namespace Valrefen.Core;

public enum AlignHorizontal
{
    Left,
    Center,
    Right
}

public enum AlignVertical
{
    Top,
    Middle,
    Bottom
}
