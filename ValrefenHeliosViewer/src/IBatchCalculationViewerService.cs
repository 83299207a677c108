namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Opens the result of a batch row in the calculation viewer.
    /// </summary>
    public interface IBatchCalculationViewerService
    {
        bool OpenCalculationViewer(IHeliosCalculationBatchRow row);
    }
}
