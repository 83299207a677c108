namespace Valrefen.HeliosViewer;

/// <summary>
///     Manages and tracks different comment states for batch calculation rows.
///     This is a pure data class responsible only for state management.
/// -
///     Private backing fields + NotifyChanged() in the Set accessor, parent row is accessor only
/// </summary>
public class CommentState
{
    /// <summary>
    /// Each setter raises a change only when the value really changes, which prevents redundant
    /// parent updates.
    /// </summary>
    private bool _calculationCompletedWithoutExport;
    /// <summary>
    /// The parent may be null, in which case changes notify nobody.
    /// </summary>
    private IHeliosCalculationBatchRow? _parentRow;

    public CommentState(IHeliosCalculationBatchRow parentRow)
    {
        _parentRow = parentRow;
    }

    /// <summary>
    ///     Gets or sets the state of the calculation completion without export.
    /// </summary>
    public bool CalculationCompletedWithoutExport
    {
        get => _calculationCompletedWithoutExport;
        set
        {
            if (_calculationCompletedWithoutExport != value)
            {
                _calculationCompletedWithoutExport = value;
                // The parent rebuilds its comments from GenerateMessage after each change.
                NotifyChanged();
            }
        }
    }

    /// <summary>
    ///     Notifies the parent of state changes
    /// </summary>
    private void NotifyChanged()
    {
        _parentRow?.UpdateCommentsInternal();
    }

    /// <summary>
    ///     Generates the comment message for the completion state based on active flags.
    /// </summary>
    public string GenerateMessage()
    {
        // This is the only flag, so the message is either this text or an empty string.
        if (CalculationCompletedWithoutExport) return "Without export to Revit";
        return string.Empty;
    }

    /// <summary>
    ///     Resets all states to their default values.
    /// </summary>
    public void Clear()
    {
        // Going through the setter means Clear notifies the parent only if the flag was set.
        CalculationCompletedWithoutExport = false;
    }
}
