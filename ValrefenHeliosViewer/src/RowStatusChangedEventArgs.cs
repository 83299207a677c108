/*
 * Carries a row and its status text before and after a change. The setters let handlers replace or
 * null each value.
 */
using System;

namespace Valrefen.HeliosViewer;

public class RowStatusChangedEventArgs : EventArgs
{
    public RowStatusChangedEventArgs(IHeliosCalculationBatchRow row, string oldStatus, string newStatus)
    {
        Row = row;
        OldStatus = oldStatus;
        NewStatus = newStatus;
    }

    public IHeliosCalculationBatchRow? Row { get; set; }

    public string? OldStatus { get; set; }

    public string? NewStatus { get; set; }
}
