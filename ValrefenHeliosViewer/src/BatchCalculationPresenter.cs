using Valrefen.Helios;
using Valrefen.WeatherData;
using System;
using System.Collections.Generic; using System.Linq; using System.Threading;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Presenter for the batch grid. Status callbacks can come from worker threads, so row-state
    /// and view updates are posted to the UI context captured at construction. Without that context
    /// they run inline on the caller's thread.
    /// </summary>
    public class BatchCalculationPresenter : IDisposable
    {
        private readonly IBatchCalculationView _view;
        private readonly IBatchCalculationModel _model;
        private readonly ITaskManagementService _taskManagementService;
        private readonly IBatchCalculationViewerService _viewerService;
        private CalculationOrchestrator _calculationOrchestrator;
        private bool _disposed;
        private readonly BatchCalculationViewService _batchCalculationViewService;
        private readonly RowStateManager _rowStateManager;
        private readonly HeliosEnvironmentManager _envManager;
        private readonly SynchronizationContext _syncContext;

        // Public read-only access to model
        public IBatchCalculationModel Model => _model;

        public BatchCalculationPresenter(
            IBatchCalculationView view,
            IBatchCalculationModel model,
            ITaskManagementService taskManagementService,
            RowStateManager rowStateManager,
            IBatchCalculationViewerService viewerService,
            HeliosEnvironmentManager envManager)
        {
            // This must be captured while the constructor runs on the UI thread. If it is null,
            // every update method below runs synchronously on whatever thread calls it.
            _syncContext = SynchronizationContext.Current; // capture UI sync context
            _view = view ?? throw new ArgumentNullException(nameof(view));
            _model = model ?? throw new ArgumentNullException(nameof(model));
            _taskManagementService = taskManagementService ?? throw new ArgumentNullException(nameof(taskManagementService));
            _rowStateManager = rowStateManager;
            _viewerService = viewerService ?? throw new ArgumentNullException(nameof(viewerService));
            _envManager = envManager;
            _batchCalculationViewService = new BatchCalculationViewService(view, model);
            AttachEventHandlers();
            InitializeView();
        }

        /// <summary>
        /// Post is asynchronous, so this returns before the state changes. The list is captured by
        /// reference, so the caller must not change it until the posted callback has run.
        /// </summary>
        public void ClearQueueStatusIfWaiting(List<IHeliosCalculationBatchRow> selectedRows)
        {
            if(_syncContext != null) {
            _syncContext.Post(_ => {
                _rowStateManager.ClearQueueStatusIfWaiting(selectedRows);
            }, null);
            } else {
                _rowStateManager.ClearQueueStatusIfWaiting(selectedRows);
            }
        }

        /// <summary>
        /// Same pattern as above: the update is queued behind earlier posts and applied after this
        /// method returns.
        /// </summary>
        public void UpdateStarting(IHeliosCalculationBatchRow currentRow, int v, int count)
        {
            if(_syncContext != null) {
            _syncContext.Post(_ => {
                _rowStateManager.UpdateStarting(currentRow, v, count);
            }, null);
            } else {
                _rowStateManager.UpdateStarting(currentRow, v, count);
            }
        }

        public void UpdateWaitingStatus(IHeliosCalculationBatchRow queueRow, string name, int v1, int v2)
        {
            if(_syncContext != null) {
            _syncContext.Post(_ => {
                _rowStateManager.UpdateWaitingStatus(queueRow, name, v1, v2);
            }, null);
            } else {
                _rowStateManager.UpdateWaitingStatus(queueRow, name, v1, v2);
            }
        }

        internal void UpdateQueueStatus(IHeliosCalculationBatchRow row, int v, int count)
        {
            if(_syncContext != null) {
            _syncContext.Post(_ => {
                _rowStateManager.UpdateQueueStatus(row,v,count);
            }, null);
            } else {
                _rowStateManager.UpdateQueueStatus(row,v,count);
            }
        }

        /// <summary>
        /// Shows an error message through the view.
        /// </summary>
        public void ShowError(string message)
        {
            _view.ShowError(message);
        }


        /// <summary>
        /// The state strings must match enum member names; names that do not parse are ignored.
        /// With no task or calculation on the row, only the grid is touched. The calculation state
        /// is set right away on the calling thread; only the view work is posted.
        /// </summary>
        public void UpdateRowStatus(IHeliosCalculationBatchRow row, string status, string controlState = null, string progressState = null)
        {
            try
            {
                var diagCalcId = row.Task?.CalculationId;
            }
            catch { }

            var oldStatus = row.Status;

            // Update the control state if provided and we have a calculation
            if (!string.IsNullOrEmpty(controlState) && row.Task?.Calculation != null)
            {
                try
                {
                    // Enum.TryParse also accepts numeric text, so "2" assigns the value 2 even
                    // when no member defines it.
                    if (Enum.TryParse<CalculationControlState>(controlState, out var parsedControlState))
                    {
                        row.Task.Calculation.ControlState = parsedControlState;
                    }
                }
                catch (Exception ex)
                {
                    System.Diagnostics.Debug.WriteLine($"Error setting ControlState: {ex.Message}");
                }
            }

            // Update the progress state if provided and we have a calculation
            if (!string.IsNullOrEmpty(progressState) && row.Task?.Calculation != null)
            {
                try
                {
                    if (Enum.TryParse<CalculationProgressState>(progressState, out var parsedProgressState))
                    {
                        row.Task.Calculation.ProgressState = parsedProgressState;
                    }
                }
                catch (Exception ex)
                {
                    System.Diagnostics.Debug.WriteLine($"Error setting ProgressState: {ex.Message}");
                }
            }

            // Find the row index and update the view
            var rowIndex = FindRowIndex(row);
            // The lookup is by reference. A row that is no longer in the model gets -1 and falls
            // back to a full grid refresh.
            if (rowIndex >= 0)
            {
                // The per-row cell update only happens when the view is a WinForms Control.
                // Otherwise a found row gets no view update at all.
                if (_view is System.Windows.Forms.Control){
                    if(_syncContext != null) {
            // The index is computed before posting, so it reflects the row order at the time of
            // the call, not at the time the callback runs.
            _syncContext.Post(_ => {
                _view.UpdateRowCell(rowIndex, "CalculationProgress", status);
                    _view.UpdateRowColor(rowIndex);
                    UpdateExportButtonState();
                    UpdateOpenCalculationButtonState();
            }, null);
            } else {
                _view.UpdateRowCell(rowIndex, "Status", status);
                    _view.UpdateRowColor(rowIndex);
                    UpdateExportButtonState();
                    UpdateOpenCalculationButtonState();
            }
                }
            }
            else
            {
                if(_syncContext != null) {
            _syncContext.Post(_ => {
                RefreshUI();
                UpdateExportButtonState();
                UpdateOpenCalculationButtonState(); // Update open button state for repainting
            }, null);
            } else {
                RefreshUI();
                UpdateExportButtonState();
                UpdateOpenCalculationButtonState(); // Update open button state for repainting
            }
            }
        }

        /// <summary>
        /// Null rows and rows not in the model are ignored. The try covers only the lookup and the
        /// inline update; an exception inside a posted callback is raised later on the UI thread.
        /// </summary>
        public void UpdateRowCommentUI(IHeliosCalculationBatchRow row, string comment)
        {
            try
            {
                // Update the view
                if (row != null)
                {
                    var rowIndex = FindRowIndex(row);
                    if (rowIndex >= 0 && _view is System.Windows.Forms.Control)
                    {
                        if(_syncContext != null) {
            _syncContext.Post(_ => {
                    _view.UpdateRowCell(rowIndex, "Comments", comment);
            }, null);
            } else {
                _view.UpdateRowCell(rowIndex, "Comments", comment);
            }
                    }
                }
            }
            catch (Exception ex)
            {
                // Don't throw - comment updates shouldn't block UI
            }
        }

        /// <summary>
        /// Gets the row index for a given calculation row.
        /// </summary>
        public int GetRowIndex(IHeliosCalculationBatchRow row)
        {
            return FindRowIndex(row);
        }

        private void AttachEventHandlers()
        {
            _view.CalculateClicked += OnCalculateClicked;
            _view.ExportResultClicked += OnExportResultClicked;
            _view.AutoExportChanged += OnAutoExportChanged;
            _view.CellContentClicked += OnCellContentClicked;
            _view.CellValueChanged += OnCellValueChanged;
            _view.FormClosingRequested += OnFormClosingRequested;
        }

        private void InitializeView()
        {
            _view.DataSource = _model.Rows;
            UpdateCalculateButtonState();
            UpdateExportButtonState();
            UpdateOpenCalculationButtonState();
            _view.SetProgressVisible(false);
            
            // Set initial progress states based on validation
            InitializeCalculationStates();
            
            // Apply row color indicators
            _view.ApplyRowColorIndicators();
        }

        private void InitializeCalculationStates()
        {
            // Set initial state for all rows to "Ready"
            foreach (var row in _model.Rows)
            {
                // Every row is reset to Ready at startup and on each load, whatever state its task
                // had before.
                _rowStateManager.UpdateReady(row);
            }

            // Refresh the grid to show the updated states
            _view.RefreshGrid();
        }

        public void LoadCalculationRows(Dictionary<string, string> batchCalculationGroups)
        {
            _model.LoadCalculationRows(batchCalculationGroups);
            UpdateCalculateButtonState();
            UpdateExportButtonState();
            UpdateOpenCalculationButtonState();
            InitializeCalculationStates();
        }

        /// <summary>
        /// Only one orchestrator exists at a time. A click while a batch is running is ignored
        /// rather than starting a second batch.
        /// </summary>
        private void OnCalculateClicked(object sender, EventArgs e)
        {
            // If already calculating, do nothing
            if (_calculationOrchestrator != null && _calculationOrchestrator.IsCalculating)
                return;

            // ToList takes a snapshot of the checked rows, so later checkbox changes do not alter
            // this run.
            var selectedRows = _batchCalculationViewService.GetSelectedRowsFromView().ToList();
            if (selectedRows.Count == 0)
            {
                _view.ShowMessage("Please select at least one row to calculate by checking the checkboxes.");
                return;
            }

            // Check for already completed calculations and filter them out
            var filteredRows = FilterAlreadyCompletedCalculations(selectedRows);
            // The filter has already shown its own warning, so a null or empty result returns
            // silently.
            if (filteredRows == null || filteredRows.Count == 0)
                return; // No calculations to perform

            // Load environments for each filtered row BEFORE creating the orchestrator
            foreach (var row in filteredRows)
            {
                // All environments are loaded before anything starts. One failure aborts the whole
                // batch, so no row is started.
                var loaded = _envManager.LoadEnvironment(row);
                if (!loaded)
                {
                    _view.ShowError($"Failed to load environment for {row.Name}. Calculation aborted.");
                    return;
                }
            }

            // Get the progress listener from the view if available
            var heliosView = _view as HeliosCalculationManager;
            if (heliosView?.CalculationProgressListener == null)
            {
                _view.ShowError("Calculation progress listener not available.");
                return;
            }

            // The concurrency limit is read once per run. Changing it in the view does not affect
            // a batch already started.
            var batchConfig = new BatchCalculationConfiguration
            {
                MaxConcurrentCalculations = _view.MaxConcurrentCalculations
            };

            // The presenter passes itself so the orchestrator can call the Update* methods. The
            // auto-export flag is fixed at start.
            _calculationOrchestrator = new CalculationOrchestrator(
                _taskManagementService, 
                _model, 
                this, 
                _view.AutoExportEnabled,
                batchConfig,
                heliosView.CalculationProgressListener);
            
            // Subscribe before RunCalculations so a completion raised during that call is not
            // missed.
            _calculationOrchestrator.CalculationCompleted += OnCalculationCompleted;
            _calculationOrchestrator.CalculatingStateChanged += OnCalculatingStateChanged;
            
            try
            {
                _calculationOrchestrator.RunCalculations(filteredRows);
            }
            catch (Exception ex)
            {
                _view.ShowError($"Error during calculation: {ex.Message}");
                // Reuses the completion path to unsubscribe, dispose the orchestrator and
                // re-enable the buttons. The handler does not read sender.
                OnCalculationCompleted(null, EventArgs.Empty); // Ensure UI resets
            }
        }

        /// <summary>
        /// This may run on a worker thread. Teardown happens on the calling thread; only view work
        /// is posted. Once the field is null, IsCalculationRunning and CancelCalculation return
        /// false. A second call skips teardown and only refreshes the UI.
        /// </summary>
        private void OnCalculationCompleted(object sender, EventArgs e)
        {
            if (_calculationOrchestrator != null)
            {
                _calculationOrchestrator.CalculationCompleted -= OnCalculationCompleted;
                _calculationOrchestrator.CalculatingStateChanged -= OnCalculatingStateChanged;
                _calculationOrchestrator.Dispose();
                _calculationOrchestrator = null;
            }
            
            if(_syncContext != null) {
            _syncContext.Post(_ => {
                UpdateExportButtonState();
                // The Calculate button reads the orchestrator field, which is already null before
                // this callback runs.
                UpdateCalculateButtonState();
                UpdateOpenCalculationButtonState();
                _view.ClearSelection();
                RefreshUI();
            }, null);
            } else {
                UpdateExportButtonState();
                UpdateCalculateButtonState();
                UpdateOpenCalculationButtonState();
                _view.ClearSelection();
                RefreshUI();
            }
        }

        private void OnCalculatingStateChanged(object sender, bool isCalculating)
        {
            if(_syncContext != null) {
            _syncContext.Post(_ => {
                UpdateCalculateButtonState();
                UpdateExportButtonState();
                UpdateOpenCalculationButtonState();
            }, null);
            } else {
                UpdateCalculateButtonState();
                UpdateExportButtonState();
                UpdateOpenCalculationButtonState();
            }
        }

        private void RefreshUI()
        {
            // Refresh the grid and update UI elements
            _view.RefreshGrid();
            _view.ApplyRowColorIndicators();
        }

        // Public method for refreshing UI from external components
        public void RefreshMinimal()
        {
            if(_syncContext != null) 
        { 
            _syncContext.Post(_ => { _view.ApplyRowColorIndicators(); }, null); }
        else { _view.ApplyRowColorIndicators(); }        
        }

        /// <summary>
        /// Export needs the design application's process running. Only rows in
        /// CompletedWithoutExport pass the filter.
        /// </summary>
        private void OnExportResultClicked(object sender, EventArgs e)
        {
            try
            {
                // Check if Revit is running before allowing export
                if (!IsRevitRunning())
                {
                    _view.ShowError("Revit must be running to export calculation results. Please start Revit and try again.");
                    return;
                }

                var selectedRows = _batchCalculationViewService.GetSelectedRowsFromView();
                // Check for already exported calculations and filter them out
                var exportableRows = FilterAlreadyExportedCalculations(selectedRows);
                if (exportableRows == null || exportableRows.Count == 0)
                    return;
                // Export results for allowed rows only
                        exportableRows.Select(r=>r.Task).ToList().ForEach(t=>_taskManagementService.MarkCompleted(t,true));
                // For each row this clears the without-export flag, refreshes the comment cell and
                // swaps the warning mark for a check mark. For example, "⚠ Completed" becomes "✓
                // Completed". Replace changes every "⚠" in the text, not only the first.
                exportableRows.ForEach(row => { row.CommentState.CalculationCompletedWithoutExport= false; UpdateRowCommentUI(row, row.Comments); var progress = row.CalculationProgress; if (!string.IsNullOrEmpty(progress) && progress.StartsWith("⚠")) { var newProgress = progress.Replace("⚠", "✓"); row.CalculationProgress = newProgress; _view.UpdateRowProgress(row, newProgress); } });
                _view.ClearSelection();
                // The count is the number of rows sent to export, not a confirmed result per row.
                _view.ShowMessage($"Export completed for {exportableRows.Count} calculation(s).");
            }
            catch (Exception ex)
            {
                _view.ShowError($"Error during export: {ex.Message}");
            }
        }


        /// <summary>
        /// Checks if Revit is currently running to allow export operations.
        /// </summary>
        /// <returns>True if Revit is running, false otherwise.</returns>
        private bool IsRevitRunning()
        {
            try
            {
                // Check for common Revit process names
                var revitProcessNames = new[]
                {
                    "Revit",
                    "Revit.exe"
                };

                foreach (var processName in revitProcessNames)
                {
                    // Process names are matched without the extension, and only on the local
                    // machine.
                    var processes = System.Diagnostics.Process.GetProcessesByName(processName.Replace(".exe", ""));
                    if (processes.Length > 0)
                    {
                        return true;
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                // If we can't check, assume Revit might be running to avoid blocking legitimate operations
                System.Diagnostics.Debug.WriteLine($"Error checking Revit process status: {ex.Message}");
                // If the process list cannot be read, export is allowed rather than blocked.
                return true;
            }
        }

        private void OnAutoExportChanged(object sender, bool e)
        {
            UpdateExportButtonState();
        }

        /// <summary>
        /// Returns false without changes when no batch is running, when the row is not running in
        /// the current batch, or when an exception occurs. On success the state changes are posted,
        /// so they take effect after true is returned.
        /// </summary>
        public bool CancelCalculation(IHeliosCalculationBatchRow row)
        {
            try
            {
                if (_calculationOrchestrator == null)
                    return false;

                // Check if this calculation is actually running
                if (!_calculationOrchestrator.IsCalculationRunning(row))
                    return false;

                // Try to cancel the calculation
                bool cancelled = _calculationOrchestrator.CancelCalculation(row);
                
                if (cancelled)
                {
                    // Scheduling UI updates for thread-safety
                    if(_syncContext != null) {
            _syncContext.Post(_ => {
                // Order matters. The grid shows the cancelled state first. Then ControlState
                // becomes Cancelled, which makes the start filter refuse this row from now on.
                // Then the task is ended and its file saved.
                _rowStateManager.UpdateStateAndProgress(row, "Cancelled", "✗ Calculation cancelled by user");
                    row.Task.Calculation.ControlState = CalculationControlState.Canceled;
                    row.Task.EndWithStatus(CalculationTaskStatus.Stopped);
                    _taskManagementService.SaveTaskFile(row.Task);
                    this.RefreshUI();
            }, null);
            } else {
                _rowStateManager.UpdateStateAndProgress(row, "Cancelled", "✗ Calculation cancelled by user");
                    row.Task.Calculation.ControlState = CalculationControlState.Canceled;
                    row.Task.EndWithStatus(CalculationTaskStatus.Stopped);
                    _taskManagementService.SaveTaskFile(row.Task);
                    this.RefreshUI();
            }
                }
                
                return cancelled;
            }
            catch (Exception ex)
            {
                // Don't throw - cancel should not block UI
                return false;
            }
        }

        /// <summary>
        /// Checks if a calculation for the specified row is currently running.
        /// </summary>
        /// <param name="row">The calculation row to check</param>
        /// <returns>True if the calculation is running, false otherwise</returns>
        public bool IsCalculationRunning(IHeliosCalculationBatchRow row)
        {
            return _calculationOrchestrator != null && _calculationOrchestrator.IsCalculationRunning(row);
        }

        /// <summary>
        /// Any content click on a data row opens the viewer. Header clicks have a negative index
        /// and are ignored.
        /// </summary>
        private void OnCellContentClicked(object sender, CellContentClickEventArgs e)
        {
            // Open the viewer for the clicked row
            if (e.RowIndex >= 0 && e.RowIndex < _model.Rows.Count)
            {
                var rows = _model.Rows;
                if (rows != null)
                {
                    // Entries that do not implement the row interface are ignored.
                    var row = rows[e.RowIndex] as IHeliosCalculationBatchRow;
                    if (row != null)
                    {
                        OpenCalculationViewer(row);
                    }
                }
            }
        }

        private void OpenCalculationViewer(IHeliosCalculationBatchRow row)
        {
            if (row == null)
                return;

            // Open the calculation viewer UI for this row
            var success = _viewerService.OpenCalculationViewer(row);
            if (!success)
            {
                _view.ShowError($"Could not open calculation viewer for '{row.Name}'. Please ensure the calculation files exist and are accessible.");
            }
        }

        private void OnCellValueChanged(object sender, CellValueChangedEventArgs e)
        {
            UpdateCalculateButtonState();
            UpdateExportButtonState();
            UpdateOpenCalculationButtonState();
            
            // Refresh row color indicators when checkbox state changes
            _view.ApplyRowColorIndicators();
        }

        private void OnSelectionChanged(object sender, EventArgs e)
        {
            UpdateCalculateButtonState();
            UpdateExportButtonState();
            
            // Refresh row color indicators when selection changes
            _view.ApplyRowColorIndicators();
        }

        /// <summary>
        /// Finds the index of a row in the model based on the row object reference.
        /// </summary>
        /// <param name="targetRow">The row to find.</param>
        /// <returns>The index of the row, or -1 if not found.</returns>
        public int FindRowIndex(IHeliosCalculationBatchRow targetRow)
        {
            // Matching is by reference, so an equal but distinct row object gives -1.
            if (_model.Rows == null)
                return -1;

            for (int i = 0; i < _model.Rows.Count; i++)
            {
                if (ReferenceEquals(_model.Rows[i], targetRow))
                    return i;
            }

            return -1;
        }

        /// <summary>
        /// Finds a row in the model based on its file path (Identity check).
        /// </summary>
        /// <param name="filePath">The file path of the row to find.</param>
        /// <returns>The row, or null if not found.</returns>
        public IHeliosCalculationBatchRow FindRowByFilePath(string filePath)
        {
            if (_model.Rows == null) return null;
            foreach (var row in _model.Rows)
            {
                // Ordinal, case-insensitive comparison without the extension, so a row's world
                // (.wld) matches the environment (.env) its worker reports; the first match wins. A
                // null path matches a row whose FilePath is also null.
                if (string.Equals(Path.ChangeExtension(row.FilePath, null), Path.ChangeExtension(filePath, null), StringComparison.OrdinalIgnoreCase)) return row;
            }
            return null;
        }


        private void OnFormClosingRequested(object sender, FormClosingRequestedEventArgs e)
        {
        }

        /// <summary>
        /// Checks for already completed calculations in the selected rows and allows filtering.
        /// </summary>
        /// <param name="selectedRows">The selected calculation rows.</param>
        /// <returns>Filtered list of rows to calculate, or null if no rows remain.</returns>
        private List<IHeliosCalculationBatchRow> FilterAlreadyCompletedCalculations(List<IHeliosCalculationBatchRow> selectedRows)
        {
            // Rows fall into three groups. Rows with no task or calculation, or whose state throws
            // on read, are run. Cancelled rows are never run from here. Example: with 5 checked
            // rows, 2 completed and 1 cancelled, the warning lists 3 names and says the remaining
            // 2 will proceed.
            var alreadyCompleted = new List<IHeliosCalculationBatchRow>();
            var cancelledCalculations = new List<IHeliosCalculationBatchRow>();
            var calculationsToPerform = new List<IHeliosCalculationBatchRow>();

            // Check each selected row for completed or cancelled calculations
            foreach (var row in selectedRows)
            {
                try
                {
                    var task = row.Task;
                    if (task?.Calculation != null)
                    {
                        var controlState = task.Calculation.ControlState;

                        // Check if calculation is already completed
                        if (controlState == CalculationControlState.Complete ||
                            controlState == CalculationControlState.CompleteWithoutExport)
                        {
                            alreadyCompleted.Add(row);
                        }
                        // Check if calculation was cancelled
                        else if (controlState == CalculationControlState.Canceled)
                        {
                            cancelledCalculations.Add(row);
                        }
                        else
                        {
                            calculationsToPerform.Add(row);
                        }
                    }
                    else
                    {
                        calculationsToPerform.Add(row);
                    }
                }
                catch (Exception ex)
                {
                    // If we can't determine status, assume calculation needs to be performed
                    calculationsToPerform.Add(row);
                }
            }

            // Show warning if there are completed or cancelled calculations
            if (alreadyCompleted.Count > 0 || cancelledCalculations.Count > 0)
            {
                var warningMessage = "";
                
                if (alreadyCompleted.Count > 0)
                {
                    var completedNames = string.Join("\r\n  • ", alreadyCompleted.Select(r => r.Name));
                    warningMessage += $"The following {alreadyCompleted.Count} calculation(s) are already completed and will be skipped:{"\r\n"}{"\r\n"}  • {completedNames}{"\r\n"}{"\r\n"}";
                }
                
                if (cancelledCalculations.Count > 0)
                {
                    var cancelledNames = string.Join("\r\n  • ", cancelledCalculations.Select(r => r.Name));
                    warningMessage += $"The following {cancelledCalculations.Count} calculation(s) were cancelled and cannot be run again:{"\r\n"}{"\r\n"}  • {cancelledNames}{"\r\n"}{"\r\n"}";
                }
                
                if (calculationsToPerform.Count > 0)
                {
                    warningMessage += $"The remaining {calculationsToPerform.Count} calculation(s) will proceed.";
                }
                else
                {
                    warningMessage += "No calculations will be performed.";
                }

                // The warning is shown even when nothing proceeds. The caller then gets null and
                // stops without another message.
                _view.ShowWarning(warningMessage);
            }

            // Return filtered list or null if no calculations to perform
            return calculationsToPerform.Count > 0 ? calculationsToPerform : null;
        }

        /// <summary>
        /// Checks for already exported calculations in the selected rows and allows filtering.
        /// </summary>
        /// <param name="selectedRows">The selected calculation rows.</param>
        /// <returns>Filtered list of rows to export, or null if no rows remain.</returns>
        private List<IHeliosCalculationBatchRow> FilterAlreadyExportedCalculations(List<IHeliosCalculationBatchRow> selectedRows)
        {
            // Completed counts as already exported, and only CompletedWithoutExport can be
            // exported. Rows in any other state, or without a calculation, are skipped without
            // being listed.
            var alreadyExported = new List<IHeliosCalculationBatchRow>();
            var exportableRows = new List<IHeliosCalculationBatchRow>();

            // Check each selected row for exportable vs already exported calculations
            foreach (var row in selectedRows)
            {
                try
                {
                    var task = row.Task;
                    if (task?.Calculation != null)
                    {
                        var controlState = task.Calculation.ControlState;

                        // Check if calculation is already exported (Completed)
                        if (controlState == CalculationControlState.Complete )
                        {
                            alreadyExported.Add(row);
                        }
                        // Check if calculation is completed but not exported (can be exported)
                        else if ( controlState == CalculationControlState.CompleteWithoutExport)
                        {
                            exportableRows.Add(row);
                        }
                    }
                    // If no calculation, skip silently as there's no result to export
                }
                catch (Exception ex)
                {
                    // If we can't determine status, skip this row for export
                    System.Diagnostics.Debug.WriteLine($"Error checking export status for {row.Name}: {ex.Message}");
                }
            }

            // Show warning if there are already exported calculations
            if (alreadyExported.Count > 0)
            {
                var exportedNames = string.Join("\r\n  • ", alreadyExported.Select(r => r.Name));
                string warningMessage = $"The following {alreadyExported.Count} calculation(s) are already exported and will be skipped:{"\r\n"}{"\r\n"}  • {exportedNames}{"\r\n"}{"\r\n"}";

                if (exportableRows.Count > 0)
                {
                    warningMessage += $"The remaining {exportableRows.Count} calculation(s) will be exported.";
                }
                else
                {
                    warningMessage += "No calculations will be exported.";
                }

                _view.ShowWarning(warningMessage);
            }

            // Return filtered list or null if no exportable rows
            if (exportableRows.Count == 0)
            {
                // The info message appears only when there was no warning, so the user never sees
                // two dialogs for one click.
                if (alreadyExported.Count == 0)
                {
                    _view.ShowMessage("No calculated results available for export. Please select calculations with status 'Completed Without Export'.");
                }
                return null;
            }

            return exportableRows;
        }

        /// <summary>
        /// Updates the calculate button state based on current selection and calculation status.
        /// </summary>
        private void UpdateCalculateButtonState()
        {
            var selectedRows = _batchCalculationViewService.GetSelectedRowsFromView().ToList();
            var hasSelectedRows = selectedRows .Count > 0;
            
            // Disabled while a batch runs even with rows checked, matching the early return in
            // OnCalculateClicked.
            var isCalculating = _calculationOrchestrator != null && _calculationOrchestrator.IsCalculating;
            
            // Enable button only if we have selected rows and not currently calculating
            var shouldEnable = hasSelectedRows && !isCalculating;
            _view.CalculateButtonEnabled = shouldEnable;
        }

        /// <summary>
        /// Updates the export button state based on auto-export setting and completed calculations.
        /// </summary>
        private void UpdateExportButtonState()
        {
            // Export button should be disabled when auto-export is enabled
            if (_view.AutoExportEnabled)
            {
                // With auto-export on, manual export is disabled whatever is selected.
                _view.ExportResultButtonEnabled = false;
            }
            else
            {
                // Check if there are any completed selected rows
                var selectedRows = _batchCalculationViewService.GetSelectedRowsFromView().ToList();
                // One exportable row among the checked rows is enough to enable the button. This
                // matches the click filter, which then skips the others.
                var hasExportableRows = selectedRows.Count > 0 && selectedRows.Any(row => 
                {
                    try
                    {
                        var task = row.Task;
                        return task?.Calculation != null && 
                               task.Calculation.ControlState == CalculationControlState.CompleteWithoutExport;
                    }
                    catch
                    {
                        return false;
                    }
                });
                
                _view.ExportResultButtonEnabled = hasExportableRows;
            }
        }

        /// <summary>
        /// Updates the open calculation button state (enabled for all calculations).
        /// </summary>
        private void UpdateOpenCalculationButtonState()
        {
            // Force a refresh of the grid to ensure the Open button repaints correctly similar to Export results
            _view.RefreshGrid();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// After the first call, repeated calls do nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    // Unsubscribe from events
                    _view.CalculateClicked -= OnCalculateClicked;
                    _view.ExportResultClicked -= OnExportResultClicked;
                    _view.AutoExportChanged -= OnAutoExportChanged;
                    _view.CellContentClicked -= OnCellContentClicked;
                    _view.CellValueChanged -= OnCellValueChanged;
                    _view.FormClosingRequested -= OnFormClosingRequested;
                    
                    // The presenter disposes the environment manager it was given, so the caller
                    // must not use it afterwards.
                    _envManager?.Dispose();
                    
                    _disposed = true;
                }
            }
        }

        internal string GetProjectName()
        {
            // Requires at least one row with a task. First throws InvalidOperationException when
            // there are no rows, and the project name comes only from the first row's task.
            var projectName = _model.Rows.First().Task.ParentId;
            return projectName;
        }
    }
}
