/*
 * Declares a sink for batch export progress and a cancellation check.
 */
namespace ElumTools.Revit.Commands.Calculate.BatchCalculator
{
    public interface IBatchCalculationExportProgress
    {
        void ReportProgress(int current, int total, string groupName);
        bool IsCancelled { get; }
    }
}
