/*
 * Lists control states of a calculation, from None through pause and cancel to completion.
 */
namespace Valrefen.Helios
{
    public enum CalculationControlState
    {
        None,
        InProgress,
        Paused,
        Canceled,
        CompleteWithoutExport,
        Complete,
        Final
    }
}
