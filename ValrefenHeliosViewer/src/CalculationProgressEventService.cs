/*
 * Turns calculation progress messages into status updates on the matching batch row, through the
 * presenter given to the constructor. HandleProgressReceived checks the message and its file path,
 * then asks FindRowByFilePath for the row. It then dispatches on the message's exact runtime type
 * to one of five private handlers. Each handler repeats its own null guards and calls the
 * presenter's UpdateRowStatus inside its own try/catch. The completed-without-export handler also
 * sets a comment flag and redraws the row's comments. Exceptions on every path are logged and not
 * rethrown, so the caller never sees a failure from this class.
 */
using Valrefen.Core;
using Valrefen.Helios;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Sends calculation progress messages to the presenter as status updates on the batch row with
    /// the same file path.
    /// </summary>
    public class CalculationProgressEventService
    {
        /// <summary>
        /// Assigned once, in the constructor, which rejects null. Every row lookup and row update
        /// in this class goes through this presenter.
        /// </summary>
        private readonly BatchCalculationPresenter _presenter;

        public CalculationProgressEventService(BatchCalculationPresenter presenter)
        {
            // A null presenter is written to the log before the exception is thrown, so the
            // failure also shows up in the log when a caller catches the exception.
            if (presenter == null)
            {
                "CalculationProgressEventService constructor: presenter is null".Log();

                throw new ArgumentNullException(nameof(presenter), "BatchCalculationPresenter cannot be null");
            }

            _presenter = presenter;
        }

        /// <summary>
        /// Exceptions are logged and swallowed so a bad message cannot break the code that raises
        /// the event.
        /// </summary>
        public void HandleProgressReceived(object sender, ICalculationProgress e)
        {
            // A null message is logged and ignored before the try block. Nothing is read from it
            // and the presenter is not touched.
            if (e == null)
            {
                "CalculationProgressEventService.HandleProgressReceived: event argument is null, cannot handle progress".Log();

                return;
            }

            // Starts as "Unknown" so the catch block has an id to log even if reading
            // CalculationId itself throws.
            string calculationId = "Unknown";

            try
            {
                // Kept outside the type checks so the catch block can log the id even when a later
                // step throws.
                calculationId = e.CalculationId ?? "Unknown";

                // The runtime type is read once here and compared by identity in the dispatch
                // below.
                var messageType = e.GetType();

                if (messageType == null)
                {
                    $"[CalculationProgressEventService][{calculationId}] GetType() returned null for event, cannot determine message type".Log();

                    return;
                }

                // Rows are matched by file path only, so a message without one cannot be applied.
                if (string.IsNullOrEmpty(e.FilePath))
                {
                    $"[CalculationProgressEventService][{calculationId}] FilePath is null or empty, cannot find row".Log();

                    return;
                }

                // FindRowByFilePath gives null both for an unknown path and for a failed lookup,
                // so neither case reaches a handler.
                var row = FindRowByFilePath(e.FilePath);
                // Messages for files not in the batch, and of types not listed below, are dropped
                // without a log entry.
                if (row != null)
                {
                    // Exact type comparison, not "is", so a subclass of one of these messages
                    // matches none of the branches.
                    if (messageType == typeof(CalculationProgressUpdate))
                        HandleProgressUpdate((CalculationProgressUpdate)e, row);
                    else if (messageType == typeof(CalculationCompleted))
                        HandleCalculationCompleted((CalculationCompleted)e, row);
                    else if (messageType == typeof(CalculationCompletedWithoutExport))
                        HandleCalculationCompletedWithoutExport((CalculationCompletedWithoutExport)e, row);
                    else if (messageType == typeof(CalculationFailed))
                        HandleCalculationFailed((CalculationFailed)e, row);
                    else if (messageType == typeof(CalculationStarted))
                        HandleCalculationStarted((CalculationStarted)e, row);
                }
            }
            catch (Exception ex)
            {
                // Handlers catch their own exceptions, so this block mostly sees failures from
                // reading the message's properties or from the casts.
                ex.Log($"CalculationProgressEventService.HandleProgressReceived: Exception for calculation '{calculationId}'");
            }
        }

        /// <summary>
        /// Forwards an in-flight progress message to the row. It skips the message when the row's
        /// calculation has already reached a completed state.
        /// </summary>
        private void HandleProgressUpdate(CalculationProgressUpdate e, IHeliosCalculationBatchRow row)
        {
            if (e == null)
            {
                "CalculationProgressEventService.HandleProgressUpdate: event is null".Log();

                return;
            }

            if (row == null)
            {
                $"CalculationProgressEventService.HandleProgressUpdate: row is null for calculation '{e.CalculationId ?? "Unknown"}'".Log();

                return;
            }

            if (_presenter == null)
            {
                $"CalculationProgressEventService.HandleProgressUpdate: _presenter is null for calculation '{e.CalculationId ?? "Unknown"}'".Log();

                return;
            }

            string calculationId = "Unknown";

            try
            {
                // Set inside the try so the catch below can log the id whenever the failure
                // happens after this read.
                calculationId = e.CalculationId ?? "Unknown";

                // Workers send progress fire-and-forget, so an update can arrive after its row's
                // completion; it is dropped then rather than set the row back in progress.
                if (row.Task?.Calculation?.ControlState is CalculationControlState.Complete or CalculationControlState.CompleteWithoutExport)
                    return;

                // Reached when the row's calculation is in any state other than the two completed
                // ones. It is also reached when row.Task or its Calculation is null, because the
                // null-conditional chain then makes the pattern test false. Example: an update
                // arriving while the calculation is running is applied, but the same update
                // arriving after Complete is dropped above.
                _presenter.UpdateRowStatus(row, e.Message, e.ControlState, e.ProgressState);
            }
            catch (Exception ex)
            {
                ex.Log($"CalculationProgressEventService.HandleProgressUpdate: Exception for calculation '{calculationId}'");
            }
        }

        /// <summary>
        /// Applies a successful completion to the row. Unlike progress updates, this has no check
        /// against the row's current state, so it is applied whatever the row shows.
        /// </summary>
        private void HandleCalculationCompleted(CalculationCompleted e, IHeliosCalculationBatchRow row)
        {
            if (e == null)
            {
                "CalculationProgressEventService.HandleCalculationCompleted: event is null".Log();

                return;
            }

            if (row == null)
            {
                $"CalculationProgressEventService.HandleCalculationCompleted: row is null for calculation '{e.CalculationId ?? "Unknown"}'".Log();

                return;
            }

            if (_presenter == null)
            {
                $"CalculationProgressEventService.HandleCalculationCompleted: _presenter is null for calculation '{e.CalculationId ?? "Unknown"}'".Log();

                return;
            }

            string calculationId = "Unknown";

            try
            {
                calculationId = e.CalculationId ?? "Unknown";

                // The event's own message, control state and progress state are passed through
                // unchanged.
                _presenter.UpdateRowStatus(row, e.Message, e.ControlState, e.ProgressState);
            }
            catch (Exception ex)
            {
                ex.Log($"CalculationProgressEventService.HandleCalculationCompleted: Exception for calculation '{calculationId}'");
            }
        }

        /// <summary>
        /// Handles a calculation that finished but did not export. It updates the status like the
        /// other handlers, then sets the row's comment flag and asks the presenter to redraw the
        /// comments.
        /// </summary>
        private void HandleCalculationCompletedWithoutExport(CalculationCompletedWithoutExport e, IHeliosCalculationBatchRow row)
        {
            if (e == null)
            {
                "CalculationProgressEventService.HandleCalculationCompletedWithoutExport: event is null".Log();

                return;
            }

            if (row == null)
            {
                $"CalculationProgressEventService.HandleCalculationCompletedWithoutExport: row is null for calculation '{e.CalculationId ?? "Unknown"}'".Log();

                return;
            }

            if (_presenter == null)
            {
                $"CalculationProgressEventService.HandleCalculationCompletedWithoutExport: _presenter is null for calculation '{e.CalculationId ?? "Unknown"}'".Log();

                return;
            }

            string calculationId = "Unknown";

            try
            {
                calculationId = e.CalculationId ?? "Unknown";

                // If this call throws, the catch below is reached before the flag is set or the
                // comments are redrawn.
                _presenter.UpdateRowStatus(row, e.Message, e.ControlState, e.ProgressState);
                // The flag is set after the status update and before the comment refresh, so the
                // redrawn comments show the completed-without-export state.
                if (row.CommentState != null)
                {
                    row.CommentState.CalculationCompletedWithoutExport = true;
                }
                else
                {
                    $"CalculationProgressEventService.HandleCalculationCompletedWithoutExport: row.CommentState is null for calculation '{calculationId}', cannot set flag".Log();

                }
                // Runs even when CommentState is null, so the comments are still redrawn.
                _presenter.UpdateRowCommentUI(row, row.Comments);
            }
            catch (Exception ex)
            {
                ex.Log($"CalculationProgressEventService.HandleCalculationCompletedWithoutExport: Exception for calculation '{calculationId}'");
            }
        }

        /// <summary>
        /// Applies a failure to the row. There is no completed-state check here, so a failure
        /// message still overwrites a row that already shows completion.
        /// </summary>
        private void HandleCalculationFailed(CalculationFailed e, IHeliosCalculationBatchRow row)
        {
            if (e == null)
            {
                "CalculationProgressEventService.HandleCalculationFailed: event is null".Log();

                return;
            }

            if (row == null)
            {
                $"CalculationProgressEventService.HandleCalculationFailed: row is null for calculation '{e.CalculationId ?? "Unknown"}'".Log();

                return;
            }

            if (_presenter == null)
            {
                $"CalculationProgressEventService.HandleCalculationFailed: _presenter is null for calculation '{e.CalculationId ?? "Unknown"}'".Log();

                return;
            }

            string calculationId = "Unknown";

            try
            {
                calculationId = e.CalculationId ?? "Unknown";

                // The failure's message, control state and progress state go to the row as
                // received.
                _presenter.UpdateRowStatus(row, e.Message, e.ControlState, e.ProgressState);
            }
            catch (Exception ex)
            {
                ex.Log($"CalculationProgressEventService.HandleCalculationFailed: Exception for calculation '{calculationId}'");
            }
        }

        /// <summary>
        /// Marks the row as started. Control and progress state come from the event, but the status
        /// text is fixed.
        /// </summary>
        private void HandleCalculationStarted(CalculationStarted e, IHeliosCalculationBatchRow row)
        {
            if (e == null)
            {
                "CalculationProgressEventService.HandleCalculationStarted: event is null".Log();

                return;
            }

            if (row == null)
            {
                $"CalculationProgressEventService.HandleCalculationStarted: row is null for calculation '{e.CalculationId ?? "Unknown"}'".Log();

                return;
            }

            if (_presenter == null)
            {
                $"CalculationProgressEventService.HandleCalculationStarted: _presenter is null for calculation '{e.CalculationId ?? "Unknown"}'".Log();

                return;
            }

            string calculationId = "Unknown";

            try
            {
                // Read before the presenter call so the catch below can name the calculation.
                calculationId = e.CalculationId ?? "Unknown";

                // The message carried by the event is ignored here; the row always shows this
                // fixed text.
                _presenter.UpdateRowStatus(row, "Calculation Started", e.ControlState, e.ProgressState);
            }
            catch (Exception ex)
            {
                ex.Log($"CalculationProgressEventService.HandleCalculationStarted: Exception for calculation '{calculationId}'");
            }
        }

        /// <summary>
        /// Returns null both when no row matches and when the lookup throws.
        /// </summary>
        private IHeliosCalculationBatchRow? FindRowByFilePath(string filePath)
        {
            // HandleProgressReceived already rejects empty paths before calling here, so this
            // check only matters for other callers.
            if (string.IsNullOrEmpty(filePath))
            {
                "CalculationProgressEventService.FindRowByFilePath: filePath is null or empty, returning null".Log();

                return null;
            }

            if (_presenter == null)
            {
                $"CalculationProgressEventService.FindRowByFilePath: _presenter is null for file '{filePath}', returning null".Log();

                return null;
            }

            try
            {
                // Whatever the presenter returns is passed back unchanged, including null when it
                // finds no row.
                return _presenter.FindRowByFilePath(filePath);
            }
            catch (Exception ex)
            {
                // The file path is included in the log entry because the calculation id is not
                // available in this method.
                ex.Log($"CalculationProgressEventService.FindRowByFilePath: Exception for file '{filePath}'");

                // A failed lookup returns null, so the caller treats it like an unknown file and
                // drops the message.
                return null;
            }
        }
    }
}
