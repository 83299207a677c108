namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// A command the batch manager sends to a running calculation: the calculation controls of the viewer.
    /// </summary>
    public enum CalculationCommand
    {
        Calculate,
        PauseResume,
        NextStep,
        Cancel
    }
}
