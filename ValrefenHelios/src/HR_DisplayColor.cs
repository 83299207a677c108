/*
 * Selects display coloring: default, grayscale or pseudocolor, numbered from zero.
 */
namespace Valrefen.Helios
{
    public enum HR_DisplayColor
    {
        Default = 0,
        Grayscale = 1,
        Pseudocolor = 2
    }
}
