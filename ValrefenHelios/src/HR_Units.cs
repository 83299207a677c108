/*
 * Lists length units, with feet as zero.
 */
namespace Valrefen.Helios
{
    public enum HR_Units
    {
        Feet = 0,
        Meters = 1,
        Millimeters = 2,
        Centimeters = 3
    }
}
