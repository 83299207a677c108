/*
 * Event data that pairs a batch row with the HeliosStandalone instance associated with it, for
 * calculation progress notifications.
 */
using Valrefen.Helios;

namespace Valrefen.HeliosViewer
{
    public class CalculationProgressEventArgs : EventArgs
    {
        public IHeliosCalculationBatchRow Row { get; set; }
        public HeliosStandalone Helios { get; set; }

        public CalculationProgressEventArgs(IHeliosCalculationBatchRow row, HeliosStandalone helios)
        {
            Row = row;
            Helios = helios;
        }
    }
}
