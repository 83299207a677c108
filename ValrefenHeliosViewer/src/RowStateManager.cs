using System;
using System.Collections.Generic;
using System.Linq;
using Valrefen.Helios;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Handles all row state updates and display management for batch calculations.
    ///
    /// Responsibilities:
    /// - Update row properties when calculation state changes
    /// - Manage state-specific display logic (queuing, starting, initializing, calculating, finalizing)
    /// </summary>
    public class RowStateManager
    {
        /// <summary>
        /// All display updates go through this view as well as onto the row itself.
        /// </summary>
        private readonly IBatchCalculationView _view;

        public RowStateManager(IBatchCalculationView view)
        {
            if (view == null)
                throw new ArgumentNullException(nameof(view));

            _view = view;
        }

        /// <summary>
        /// Updates row state and progress together in a single operation.
        /// This is the primary method for updating row display.
        /// </summary>
        /// <param name="row">Row to update</param>
        /// <param name="state">Friendly state name (e.g., "Queued", "Calculating...")</param>
        /// <param name="progress">Progress text (e.g., "50%", or status message)</param>
        public void UpdateStateAndProgress(IHeliosCalculationBatchRow row, string state, string progress)
        {
            // Every Update method ignores a null row instead of throwing.
            if (row == null)
                return;

            // The row properties are set before the view is notified, so the view sees the new
            // values.
            row.CalculationState = state;
            row.CalculationProgress = progress;
            _view.UpdateRowState(row, state);
            _view.UpdateRowProgress(row, progress);
        }

        /// <summary>
        /// Updates row for queued state - picked up but waiting for previous calculations to complete.
        /// </summary>
        public void UpdateQueueStatus(IHeliosCalculationBatchRow row, int queuePosition, int totalCount)
        {
            if (row == null)
                return;

            // Position and count are shown as given; for example, 2 and 5 give "Queued (#2 of 5)".
            var state = $"Queued (#{queuePosition} of {totalCount})";
            // ClearQueueStatusIfWaiting finds rows by the word "Waiting" in this text, so the word
            // must stay in it.
            var progress = $"⏳  Waiting in queue... (#{queuePosition} of {totalCount})";
            UpdateStateAndProgress(row, state, progress);
        }

        /// <summary>
        /// Updates row for limited waiting state - this specific row is being processed but waiting
        /// for one of the currently running calculations to complete before it tries to get a slot.
        /// </summary>
        public void UpdateWaitingStatus(IHeliosCalculationBatchRow row, string waitingFor, int remainingPosition, int remainingTotal)
        {
            if (row == null)
                return;

            var state = $"Queued (#{remainingPosition} of {remainingTotal} remaining)";
            // This text also contains "Waiting", so these rows are reset too when processing
            // stops.
            var progress = $"⏳  Waiting for {waitingFor} to complete... (#{remainingPosition} of {remainingTotal} remaining)";
            UpdateStateAndProgress(row, state, progress);
        }

        /// <summary>
        /// Updates row for starting state - this row got a slot and is about to begin.
        /// </summary>
        public void UpdateStarting(IHeliosCalculationBatchRow row, int currentPosition, int totalCount)
        {
            if (row == null)
                return;

            var state = $"Starting... ({currentPosition} of {totalCount})";
            // This progress text has no "Waiting", so starting rows are left alone by
            // ClearQueueStatusIfWaiting.
            var progress = "Initializing calculation engine...";
            UpdateStateAndProgress(row, state, progress);
        }

        /// <summary>
        /// Updates row when calculation is ready (environment is open, calculation points are imported).
        /// </summary>
        public void UpdateReady(IHeliosCalculationBatchRow row)
        {
            if (row == null)
                return;

            // The text differs slightly from ResetToReady ("Ready for calculation..." vs "Ready").
            UpdateStateAndProgress(row, 
                "Ready for calculation...",
                "⏸ Ready for calculation...");
        }

        /// <summary>
        /// Updates row for initializing state - Helios environment is opening.
        /// </summary>
        public void UpdateInitializing(IHeliosCalculationBatchRow row)
        {
            if (row == null)
                return;

            UpdateStateAndProgress(row,
                "Initializing...",
                "Opening calculation environment...");
        }

        /// <summary>
        /// Updates row for calculating state - Helios engine is running.
        /// </summary>
        public void UpdateCalculating(IHeliosCalculationBatchRow row)
        {
            if (row == null)
                return;

            UpdateStateAndProgress(row,
                "Calculating...",
                "Starting Helios calculation engine...");
        }

        /// <summary>
        /// Called when a calculation has completed. Does not change the row display.
        /// </summary>
        public void UpdateCompleted(IHeliosCalculationBatchRow row)
        {
        }

        /// <summary>
        /// Updates row for finalizing state - calculation complete, processing results.
        /// </summary>
        public void UpdateFinalizing(IHeliosCalculationBatchRow row, bool success)
        {
            // One method covers both outcomes; success chooses which text pair is shown.
            if (row == null)
                return;

            var state = success ? "Finalizing..." : "Processing Error...";
            var progress = success ? "Saving results and updating task..." : "Handling calculation failure...";
            UpdateStateAndProgress(row, state, progress);
        }

        /// <summary>
        /// Updates row for timeout state - queued calculation timed out.
        /// </summary>
        public void UpdateTimeout(IHeliosCalculationBatchRow row)
        {
            if (row == null)
                return;

            // The 30-minute figure is fixed text and is not derived from any timeout value.
            UpdateStateAndProgress(row,
                "Timeout",
                "Calculation timed out after 30 minutes");
        }

        /// <summary>
        /// Updates row for skipped state - already calculating (race condition).
        /// </summary>
        public void UpdateSkipped(IHeliosCalculationBatchRow row)
        {
            if (row == null)
                return;

            UpdateStateAndProgress(row,
                "Skipped",
                "Already calculating");
        }

        /// <summary>
        /// Updates row for failed state with error message.
        /// </summary>
        public void UpdateFailed(IHeliosCalculationBatchRow row, string errorMessage)
        {
            if (row == null)
                return;

            // A null message gives just "Error: ", because string concatenation treats null as
            // empty.
            UpdateStateAndProgress(row,
                "Failed",
                "Error: " + errorMessage);
        }

        /// <summary>
        /// Updates row for out-of-memory failure.
        /// </summary>
        public void UpdateOutOfMemory(IHeliosCalculationBatchRow row)
        {
            if (row == null)
                return;

            UpdateStateAndProgress(row,
                "Failed",
                "Out of memory - try calculating fewer rows at once");
        }

        /// <summary>
        /// Resets row back to ready state after being checked in batch window.
        /// </summary>
        public void ResetToReady(IHeliosCalculationBatchRow row)
        {
            if (row == null)
                return;

            UpdateStateAndProgress(row,
                "Ready",
                "⏸ Ready for calculation");
        }

        /// <summary>
        /// Clears queued status for any rows that are still waiting when processing stops.
        /// </summary>
        public void ClearQueueStatusIfWaiting(IEnumerable<IHeliosCalculationBatchRow>? rows)
        {
            if (rows == null) return;

            foreach (var row in rows)
            {
                // The match is case-sensitive; only rows whose progress text contains "Waiting"
                // are reset.
                if (!string.IsNullOrEmpty(row.CalculationProgress) &&
                    row.CalculationProgress.Contains("Waiting"))
                {
                    // ResetToReady's text has no "Waiting", so a second pass leaves the row
                    // unchanged.
                    ResetToReady(row);
                }
            }
        }
    }
}
