/*
 * Declares the screen contract a caller drives. Properties switch the buttons, auto-export, title
 * and concurrency limit. Events report the user's clicks, edits and close requests. Methods redraw
 * the grid or single rows and show messages.
 */
namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// The batch calculation screen, as the presenter and the row state manager drive it.
    /// </summary>
    public interface IBatchCalculationView
    {
        /// <summary>
        /// This is typed as object, so the contract does not fix what kind of list the grid binds
        /// to.
        /// </summary>
        object DataSource { get; set; }
        bool CalculateButtonEnabled { get; set; }
        bool ExportResultButtonEnabled { get; set; }
        bool AutoExportEnabled { get; set; }
        string FormTitle { get; set; }
        int MaxConcurrentCalculations { get; set; }

        event EventHandler CalculateClicked;
        event EventHandler ExportResultClicked;
        /// <summary>
        /// This passes a plain bool as its argument instead of an EventArgs subclass.
        /// </summary>
        event EventHandler<bool> AutoExportChanged;
        event EventHandler<CellContentClickEventArgs> CellContentClicked;
        event EventHandler<CellValueChangedEventArgs> CellValueChanged;
        event EventHandler<FormClosingRequestedEventArgs> FormClosingRequested;

        void RefreshGrid();
        /// <summary>
        /// Rows are addressed by their row object here and by grid index in the cell and colour
        /// methods below.
        /// </summary>
        void UpdateRowProgress(IHeliosCalculationBatchRow row, string progress);
        void UpdateRowState(IHeliosCalculationBatchRow row, string state);
        void UpdateRowCell(int rowIndex, string columnName, object value);
        void UpdateRowColor(int rowIndex);
        /// <summary>
        /// Message, error and warning are kept as three separate calls, one per severity.
        /// </summary>
        void ShowMessage(string message);
        void ShowError(string message);
        void ShowWarning(string message);
        void SetProgressVisible(bool visible);
        void ApplyRowColorIndicators();
        void ClearSelection();
    }
}
