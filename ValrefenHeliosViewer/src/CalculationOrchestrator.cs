using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading;


namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Orchestrates batch calculations with configurable concurrency support
    /// </summary>
    public class CalculationOrchestrator
    {
        #region Fields

        private readonly ITaskManagementService _taskManagementService;
        private readonly BatchCalculationPresenter _presenter;
        private readonly bool _autoExport;
        private bool _isCalculating;
        private readonly BatchCalculationConfiguration _configuration;

        // Queue and tracking
        private ConcurrentQueue<IHeliosCalculationBatchRow> _pendingQueue;
        private List<IHeliosCalculationBatchRow> _allRows;

        // HTTP listener for progress callbacks from worker processes
        private CalculationProgressHttpListener _calculationProgressListener;

        // Running calculations tracking
        private ConcurrentDictionary<string, IHeliosCalculationBatchRow> _runningCalculations = new();
        private ConcurrentDictionary<string, bool> _completedCalculations = new(); // Track completed instances
        private ConcurrentDictionary<string, DateTime> _recentCompletions = new(); // Track recently completed to prevent duplicates
        private readonly TimeSpan _debounceWindow = TimeSpan.FromMilliseconds(500); // Prevent duplicate callbacks
        private readonly object _completionLock = new object(); // Synchronize completion checks
        /// <summary>
        /// Added to _runningCalculations.Count in every limit check. It is changed only through
        /// Interlocked calls.
        /// </summary>
        private int _startingCalculations = 0; // Track calculations being started but not yet in _runningCalculations
        private ConcurrentDictionary<string, int> _processTracking = new(); // Track calculationId -> processId
        private ConcurrentDictionary<IHeliosCalculationBatchRow, bool> _failedLaunchRows = new(); // Rows whose launch has already failed once

        #endregion

        #region Properties

        public bool IsCalculating => _isCalculating;
        
        // Map rows to their active calculation IDs for cancellation
        private ConcurrentDictionary<IHeliosCalculationBatchRow, string> _rowToInstanceId = new();

        #endregion

        #region Events

        public event EventHandler CalculationCompleted;
        public event EventHandler<bool> CalculatingStateChanged;

        #endregion

        #region Constructor

        public CalculationOrchestrator(
            ITaskManagementService taskManagementService,
            IBatchCalculationModel model,
            BatchCalculationPresenter uiUpdater,
            bool autoExport,
            BatchCalculationConfiguration configuration,
            CalculationProgressHttpListener calculationProgressListener)
        {
            _taskManagementService = taskManagementService;
            _presenter = uiUpdater;
            _autoExport = autoExport;
            _configuration = configuration;
            _calculationProgressListener = calculationProgressListener;

            // Subscribe to the progress completion notifications from worker processes
            _calculationProgressListener.CalculationCompleted += OnCalculationCompleted;
            _calculationProgressListener.CalculationCompletedWithoutExport += OnCalculationCompletedWithoutExport;
        }

        #endregion

        #region Public Methods

        public void RunCalculations(List<IHeliosCalculationBatchRow> selectedRows)
        {
            // A second batch is ignored while one is active. An empty selection leaves the state
            // untouched and raises no events.
            if (_isCalculating) return;

            if (selectedRows.Count == 0) return;

            _isCalculating = true;
            CalculatingStateChanged?.Invoke(this, true);

            // Initialize queue and tracking
            _allRows = selectedRows;
            _pendingQueue = new ConcurrentQueue<IHeliosCalculationBatchRow>(selectedRows);
            // All tracking is reset per batch. Callbacks from an earlier batch's instances will
            // not be found in the cleared maps.
            _runningCalculations.Clear();
            _completedCalculations.Clear();
            _recentCompletions.Clear();
            _processTracking.Clear();
            _rowToInstanceId.Clear();
            _failedLaunchRows.Clear();
            _startingCalculations = 0;

            // Initialize queue status for all rows
            InitializeQueueStatus(selectedRows);

            // Start the HTTP listener for progress callbacks from worker processes
            if (_calculationProgressListener != null)
            {
                try
                {
                    // Falls back to a fixed name when there is no presenter.
                    var projectName = _presenter?.GetProjectName() ?? "ElumTools";
                    _calculationProgressListener.StartListening(projectName);
                }
                catch (Exception)
                {
                    // Failed to start listener - worker processes will continue but progress won't be tracked
                }
            }

            // Start initial batch of calculations up to the limit
            var initialBatchSize = Math.Min(_configuration.MaxConcurrentCalculations, _pendingQueue.Count);
            for (int i = 0; i < initialBatchSize; i++)
            {
                StartNextCalculation();
            }
        }

        private void StartNextCalculation()
        {
            // Reserve a slot immediately to prevent race conditions
            var startingCount = Interlocked.Increment(ref _startingCalculations);
            
            try
            {
                // Check concurrency limit (including calculations we're starting)
                var currentRunning = _runningCalculations.Count + startingCount;
                if (currentRunning > _configuration.MaxConcurrentCalculations)
                {
                    Interlocked.Decrement(ref _startingCalculations);
                    return;
                }

                // Dequeue next calculation
                if (!_pendingQueue.TryDequeue(out var nextRow))
                {
                    Interlocked.Decrement(ref _startingCalculations);
                    
                    // No more calculations pending - check if all are complete
                    if (_runningCalculations.Count == 0 && _pendingQueue.Count == 0 && _startingCalculations == 0)
                    {
                        CompleteAllCalculations();
                    }
                    return;
                }

                // Check if calculations have been cancelled
                if (!_isCalculating)
                {
                    Interlocked.Decrement(ref _startingCalculations);
                    return;
                }

                // Update queue status
                var queueIndex = _allRows.Count - _pendingQueue.Count;
                _presenter.UpdateQueueStatus(nextRow, queueIndex, _allRows.Count);

                // Create launch arguments
                // Generate instance ID first so we can pass it to the child process
                var instanceId = Guid.NewGuid().ToString();
                
                // autoSave is always passed as true. The user's export choice travels in
                // autoFinalize and decides which completion event comes back.
                var args = Globals.HeliosViewerLaunchArguments.CreateForHiddenCalculation(
                    nextRow.FilePath,
                    autoCalc: true,
                    autoSave: true,
                    autoFinalize: _autoExport,
                    progressCommunicationEnabled: true,
                    progressCommunicationUrl: "http://localhost:9877",
                    progressInstanceId: instanceId);

                // Launch calculation
                int processId = 0;
                bool started = Globals.LaunchHeliosViewerInstance(args, ref processId);

                if (started)
                {
                    // Track running calculation using instanceId as key
                    _runningCalculations.TryAdd(instanceId, nextRow);

                    // Track process ID for potential cancellation
                    _processTracking.TryAdd(instanceId, processId);

                    // Track row to instance ID mapping for cancellation
                    _rowToInstanceId.TryAdd(nextRow, instanceId);

                    // Release the starting slot now that it's tracked in _runningCalculations
                    Interlocked.Decrement(ref _startingCalculations);
                }
                else
                {
                    // Failed to start - release slot and re-queue
                    Interlocked.Decrement(ref _startingCalculations);
                    // A first failed launch puts the row at the back of the queue, so other pending rows
                    // are tried before it again; a second failure drops the row. The retry runs on the
                    // same thread after a 100 ms pause.
                    if (_failedLaunchRows.TryAdd(nextRow, true))
                        _pendingQueue.Enqueue(nextRow);
                    Thread.Sleep(100); // Brief delay before retry
                    StartNextCalculation(); // Try again with next
                }
            }
            catch (Exception)
            {
                // Release the starting slot on exception
                Interlocked.Decrement(ref _startingCalculations);
            }
        }

        private void OnCalculationCompleted(object sender, CalculationCompleted e)
        {
            var calcIdPreview = e.CalculationId ?? "Unknown";
            
            HandleCalculationCompletion(e.FilePath, exported: true, e.InstanceId, calculationId: calcIdPreview);
        }

        private void OnCalculationCompletedWithoutExport(object sender, CalculationCompletedWithoutExport e)
        {
            var calcIdPreview = e.CalculationId ?? "Unknown";
            
            HandleCalculationCompletion(e.FilePath, exported: false, e.InstanceId, calculationId: calcIdPreview);
        }

        private void HandleCalculationCompletion(string filePath, bool exported, string instanceId, string calculationId = null)
        {
            var now = DateTime.UtcNow;
            
            // Check for duplicate using instanceId
            if (!_completedCalculations.TryAdd(instanceId, true))
            {
                return; // Duplicate callback from child process, ignore
            }

            // Record completion timestamp
            _recentCompletions.AddOrUpdate(instanceId, now, (key, oldValue) => now);
            
            // Clean up old timestamps (older than 5 minutes) to prevent memory growth
            if (_recentCompletions.Count > 100)
            {
                var oldKeys = _recentCompletions.Where(kvp => now - kvp.Value > TimeSpan.FromMinutes(5))
                    .Select(kvp => kvp.Key)
                    .ToList();
                foreach (var key in oldKeys)
                {
                    _recentCompletions.TryRemove(key, out _);
                }
            }

            // Find the row by looking up the instanceId in _runningCalculations
            IHeliosCalculationBatchRow completedRow = null;
            
            if (_runningCalculations.TryRemove(instanceId, out completedRow))
            {
                // Remove process tracking for this calculation
                _processTracking.TryRemove(instanceId, out _);
                
                // Remove row to instance mapping for this calculation
                _rowToInstanceId.TryRemove(completedRow, out _);
            }

            // completedRow is null when the instanceId was never tracked or was already removed.
            // Scheduling below still runs in that case.
            if (completedRow != null)
            {
                // Mark as completed
                _taskManagementService.MarkCompleted(completedRow.Task, exported);
            }

            // Check if there are more calculations waiting
            var currentRunning = _runningCalculations.Count + _startingCalculations;
            // Either fill a freed slot or, when nothing is running, starting or pending, end the
            // batch. Starting counts, so a launch in progress keeps the batch from ending early.
            if (_isCalculating && _pendingQueue.Count > 0 && currentRunning < _configuration.MaxConcurrentCalculations)
            {
                // Start another calculation if we're below the limit
                StartNextCalculation();
            }
            // Check if all calculations are complete
            else if (_runningCalculations.Count == 0 && _pendingQueue.Count == 0 && _startingCalculations == 0)
            {
                CompleteAllCalculations();
            }
        }

        private void CompleteAllCalculations()
        {
            // This runs once per batch because it clears _isCalculating. After Cancel the flag is
            // already false, so a cancelled batch never raises CalculationCompleted.
            if (!_isCalculating) return;

            _isCalculating = false;
            CalculatingStateChanged?.Invoke(this, false);
            CalculationCompleted?.Invoke(this, EventArgs.Empty);

        }

        #endregion

        #region Cancellation

        public void Cancel()
        {
            if (!_isCalculating) return;

            // Clearing the flag stops queued starts, and StartNextCalculation also checks it after
            // dequeuing. Processes already launched keep running, and their callbacks still mark
            // their tasks completed.
            _isCalculating = false;

            // Clear pending queue
            while (_pendingQueue.TryDequeue(out _)) { }

            // Note: Running calculations will complete but not start new ones

            CalculatingStateChanged?.Invoke(this, false);
        }

        #endregion

        #region Private Methods

        private void InitializeQueueStatus(List<IHeliosCalculationBatchRow> selectedRows)
        {
            for (int i = 0; i < selectedRows.Count; i++)
            {
                var row = selectedRows[i];
                _presenter.UpdateQueueStatus(row, i + 1, selectedRows.Count);
            }
            _presenter.RefreshMinimal();
        }

        /// <summary>
        /// Cancels a calculation for a specific row by killing its process
        /// </summary>
        public bool CancelCalculation(IHeliosCalculationBatchRow row)
        {
            try
            {
                // Check if this row has a running calculation using the row-to-instance mapping
                string instanceId = null;
                // Returns false when the row was never launched or has already completed or been
                // cancelled.
                if (!_rowToInstanceId.TryGetValue(row, out instanceId))
                {
                    return false;
                }

                // Get the process ID for this calculation
                int processId = 0;
                if (!_processTracking.TryGetValue(instanceId, out processId))
                {
                    return false;
                }

                // Try to kill the process
                try
                {
                    var process = Process.GetProcessById(processId);
                    // A process that has already exited is left to its completion callback, and
                    // false is returned.
                    if (process != null && !process.HasExited)
                    {
                        process.Kill();
                        // The exit wait's result is not checked. Tracking is removed even if the
                        // process is still exiting after 5 seconds.
                        process.WaitForExit(5000); // Wait up to 5 seconds for process to exit

                        // Remove from tracking
                        IHeliosCalculationBatchRow removedRow = null;
                        _runningCalculations.TryRemove(instanceId, out removedRow);
                        _processTracking.TryRemove(instanceId, out _);
                        _rowToInstanceId.TryRemove(row, out _);
                        // Marking the killed instance as completed makes any late callback from it
                        // a duplicate, so it cannot mark the task or trigger a second start. The
                        // row's task is not marked completed here.
                        _completedCalculations.TryAdd(instanceId, true);

                        // Continue with next calculation if needed
                        var currentRunning = _runningCalculations.Count + _startingCalculations;
                        if (_isCalculating && _pendingQueue.Count > 0 && currentRunning < _configuration.MaxConcurrentCalculations)
                        {
                            StartNextCalculation();
                        }
                        else if (_runningCalculations.Count == 0 && _pendingQueue.Count == 0 && _startingCalculations == 0)
                        {
                            CompleteAllCalculations();
                        }

                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                catch (ArgumentException)
                {
                    // Process doesn't exist anymore
                    return false;
                }
                catch (Exception)
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Checks if a row has a running calculation that can be cancelled
        /// </summary>
        public bool IsCalculationRunning(IHeliosCalculationBatchRow row)
        {
            // True only from a successful launch until the row's completion callback or
            // cancellation.
            return _rowToInstanceId.ContainsKey(row);
        }

        #endregion

        #region IDisposable

        public void Dispose()
        {
            // Unsubscribe from events to prevent memory leaks
            if (_calculationProgressListener != null)
            {
                // After this, completion callbacks no longer reach the orchestrator, so running
                // rows stay tracked.
                _calculationProgressListener.CalculationCompleted -= OnCalculationCompleted;
                _calculationProgressListener.CalculationCompletedWithoutExport -= OnCalculationCompletedWithoutExport;
            }
        }

        // Finalizer as safety net
        ~CalculationOrchestrator()
        {
            Dispose();
        }

        #endregion
    }
}
