namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// A progress message that a hidden calculation posts to the batch manager.
    /// </summary>
    public interface ICalculationProgress
    {
        string InstanceId { get; set; }
        string FilePath { get; set; }
        DateTime Timestamp { get; set; }
        string CalculationId { get; set; }
        string ControlState { get; set; }
        string ProgressState { get; set; }
    }
}
