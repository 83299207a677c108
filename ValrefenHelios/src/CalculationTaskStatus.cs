/*
 * Lists lifecycle statuses of a calculation task, numbered implicitly from zero.
 */
namespace Valrefen.Helios
{
    public enum CalculationTaskStatus
    {
        None,
        Started,
        Completed,
        Stopped,
        Closed,
        CompletedWithoutExport
    }
}
