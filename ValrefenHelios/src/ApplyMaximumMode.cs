/*
 * Names where a maximum is applied: nowhere, custom, interior or exterior.
 */
namespace Valrefen.Helios
{
    public enum ApplyMaximumMode
    {
        None = 0,
        Custom = 1,
        Interior = 2,
        Exterior = 3
    }
}
