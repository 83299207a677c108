/*
 * Maps false and true onto the integers 0 and 1.
 */
namespace Valrefen.Helios
{
    public enum HR_Boolean
    {
        False = 0,
        True = 1
    }
}
