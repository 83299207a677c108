/*
 * Identifies which layout result is chosen: none, the calculated one or one of three estimates.
 */
namespace Valrefen.Helios
{
    public enum LuminaireLayoutAssistantSelectedResult
    {
        None = 0,
        Calculated = 1,
        Estimated0 = 2,
        Estimated1 = 3,
        Estimated2 = 4
    }
}
