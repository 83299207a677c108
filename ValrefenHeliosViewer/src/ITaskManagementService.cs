using Valrefen.Helios;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Reads, completes and writes the calculation task file beside an environment.
    /// </summary>
    public interface ITaskManagementService
    {
        CalculationTask LoadCalculationTask(string envPath);
        TaskCompletionInfo MarkCompleted(CalculationTask task, bool mustBeExoprted = true);
        void SaveTaskFile(CalculationTask task);
    }
}
