using System.ComponentModel;
using Valrefen.Helios;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// One row of the batch calculation grid, as the model, presenter and orchestrator see it.
    /// </summary>
    public interface IHeliosCalculationBatchRow : INotifyPropertyChanged
    {
        bool Calculate { get; set; }
        string Name { get; set; }
        string Status { get; set; }
        string CalculationState { get; set; }
        string CalculationProgress { get; set; }
        string FilePath { get; set; }
        CalculationTask Task { get; set; }
        string Comments { get; set; }
        CommentState CommentState { get; }
        void UpdateCommentsInternal();
    }
}
