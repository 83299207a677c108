/*
 * Runs one HeliosStandalone calculation and reports its lifecycle through a
 * CalculationProgressSender. CalculateWithProgressAsync subscribes to the progress and cancel
 * events, sends a started message and starts the calculation. It then polls the control state
 * until the run finishes and sends a completed, completed-without-export or failed message. The
 * event handlers and the failure path post on thread-pool tasks that are not awaited, so reporting
 * never holds up the calculation. With no sender every send is skipped, while the calculation
 * still runs.
 */
using System.Runtime.Versioning;
using Valrefen.Helios;

namespace Valrefen.HeliosViewer
{
    [SupportedOSPlatform("windows")]
    public class HeliosStandaloneProgressWrapper
    {
        private readonly HeliosStandalone _helios;
        private CalculationProgressSender _progressSender;
        private Task _completionTask;
        /// <summary>
        /// Set just before the completion message goes out and never reset, so a wrapper reports
        /// completion at most once, even if CalculateWithProgressAsync is called again.
        /// </summary>
        private bool _completionSent = false;

        /// <summary>
        /// The sender may be null, which turns every report into a no-op.
        /// </summary>
        public HeliosStandaloneProgressWrapper(HeliosStandalone helios, CalculationProgressSender progressSender = null)
        {
            _helios = helios;
            _progressSender = progressSender;
            _helios.CalculationSummarySerializationMode = Core.Serialization.Mode.JsonDotNetJson;
        }

        /// <summary>
        /// Builds its own sender from the base URL and optional instance id. Otherwise the setup
        /// matches the other constructor, including the summary serialization mode set on the
        /// calculation object.
        /// </summary>
        public HeliosStandaloneProgressWrapper(HeliosStandalone helios, string baseUrl, string instanceId = null)
        {
            _helios = helios;
            _progressSender = new CalculationProgressSender(baseUrl, instanceId);
            _helios.CalculationSummarySerializationMode = Core.Serialization.Mode.JsonDotNetJson;
        }

        public async Task CalculateWithProgressAsync()
        {
            // Handlers are attached for this call only and removed in finally, so repeated calls
            // do not stack duplicate subscriptions.
            _helios.CalculationProgress += OnCalculationProgress;
            _helios.CalculationCanceled += OnCalculationCanceled;

            try
            {
                var calculationId = GetCalculationId();
                var controlState = GetControlState();
                var progressState = GetProgressState();

                // Awaited, so the started message finishes its whole retry loop before Calculate
                // is called; if the receiver is unreachable that can take about 51.5 s. With no
                // sender, the null-conditional falls back to an already completed task.
                await (_progressSender?.SendCalculationStartedAsync(
                    _helios.EnvironmentFilePath,
                    calculationId,
                    controlState,
                    progressState) ?? Task.CompletedTask);

                // Not awaited; the end of the run is detected by the polling loop below.
                _helios.Calculate();

                // Polls every 100 ms until Complete, Final or Canceled (a failed run ends as
                // Canceled); if Calculation is or becomes null the loop ends at once.
                while (_helios.Calculation != null &&
                       _helios.Calculation.ControlState != CalculationControlState.Complete &&
                       _helios.Calculation.ControlState != CalculationControlState.Final &&
                       _helios.Calculation.ControlState != CalculationControlState.Canceled)
                {
                    await Task.Delay(100);
                }

                // Re-read after the loop because the ids and states can change while the run is in
                // progress.
                calculationId = GetCalculationId();
                controlState = GetControlState();
                progressState = GetProgressState();

                // Canceled runs are skipped here because OnCalculationCanceled reports
                // cancellation as a failure.
                if (_helios.Calculation.ControlState != CalculationControlState.Canceled && 
                    !_completionSent)
                {
                    _completionSent = true;
                    
                    if (_progressSender != null)
                    {
                        try
                        {
                            // CalculationTimes.Total is a string inserted as-is; for example,
                            // "12.5" yields "Calculation completed in 12.5 seconds".
                            string elapsedTime = _helios.Calculation.CalculationTimes.Total;
                            string message = $"Calculation completed in {elapsedTime} seconds";

                            // AutoFinalize picks between the "completed" message and the
                            // "completed without export" message, which carries that state.
                            if (_helios.AutoFinalize)
                            {
                                await _progressSender.SendCalculationCompletedAsync(
                                    _helios.EnvironmentFilePath,
                                    message,
                                    calculationId,
                                    controlState,
                                    progressState);
                            }
                            else
                            {
                                await _progressSender.SendCalculationCompletedWithoutExportAsync(
                                    _helios.EnvironmentFilePath,
                                    message,
                                    calculationId,
                                    CalculationControlState.CompleteWithoutExport.ToString(),
                                    progressState);
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Captured here, before the background send, so the message shows the state at the
                // moment of failure. elapsedTime is null when Calculation is null, which leaves
                // the number blank in the text.
                var calculationId = GetCalculationId();
                var controlState = GetControlState();
                var progressState = GetProgressState();
                var elapsedTime = _helios.Calculation?.CalculationTimes.Total;
                
                if (_progressSender != null)
                {
                    var _ex = ex;
                    // Not awaited, so the original exception is rethrown at once rather than after
                    // the sender's retries finish.
                    _ = Task.Run(async () =>
                    {
                        try
                        {
                            await _progressSender.SendCalculationFailedAsync(
                                _helios.EnvironmentFilePath,
                                _ex.Message,
                                $"Calculation failed after {elapsedTime} seconds: {_ex.Message}",
                                calculationId,
                                controlState,
                                progressState);
                        }
                        catch (Exception) { }
                    });
                }
                // A bare throw keeps the original stack trace for the caller.
                throw;
            }
            finally
            {
                _helios.CalculationProgress -= OnCalculationProgress;
                _helios.CalculationCanceled -= OnCalculationCanceled;
            }
        }

        /// <summary>
        /// Reads the ids and states on the thread that raises the event, then fetches the progress
        /// figures and posts them on a thread-pool task. Each event starts its own task, so updates
        /// can reach the receiver out of order.
        /// </summary>
        private void OnCalculationProgress()
        {
            if (_progressSender != null && _helios.Calculation != null)
            {
                var calculationId = GetCalculationId();
                var controlState = GetControlState();
                var progressState = GetProgressState();
                
                _ = Task.Run(async () =>
                {
                    try
                    {
                        double progress = 0;
                        double total = 0;
                        string progressMessage = "";

                        // GetProgress fills the three ref locals; if it throws, the catch below
                        // drops the update silently.
                        _helios.GetProgress(ref progress, ref total, ref progressMessage);
                        await _progressSender.SendProgressUpdateAsync(
                            _helios.EnvironmentFilePath,
                            progress,
                            total,
                            progressMessage,
                            calculationId,
                            controlState,
                            progressState);
                    }
                    catch (Exception) { }
                });
            }
        }

        /// <summary>
        /// Cancellation is sent as a failure message whose error text is a fixed cancel string.
        /// </summary>
        private void OnCalculationCanceled()
        {
            if (_progressSender != null)
            {
                var calculationId = GetCalculationId();
                var controlState = GetControlState();
                var progressState = GetProgressState();
                
                _ = Task.Run(async () =>
                {
                    try
                    {
                        string elapsedTime = _helios.Calculation.CalculationTimes.Total;
                        await _progressSender.SendCalculationFailedAsync(
                            _helios.EnvironmentFilePath,
                            "Calculation was canceled",
                            $"Calculation was canceled after {elapsedTime} seconds",
                            calculationId,
                            controlState,
                            progressState);
                    }
                    catch (Exception) { }
                });
            }
        }

        public void WaitForCompletionRequest(int timeoutMs = 5000)
        {
        }

        /// <summary>
        /// Each of these getters returns "Unknown" when any link in the chain is null or the read
        /// throws, so callers always receive a non-null string.
        /// </summary>
        private string GetCalculationId()
        {
            try
            {
                return _helios?.Task?.CalculationId ?? "Unknown";
            }
            catch
            {
                return "Unknown";
            }
        }

        private string GetControlState()
        {
            try
            {
                // Yields the enum member name, such as Complete or Canceled.
                return _helios?.Calculation?.ControlState.ToString() ?? "Unknown";
            }
            catch
            {
                return "Unknown";
            }
        }

        private string GetProgressState()
        {
            try
            {
                return _helios?.Calculation?.ProgressState.ToString() ?? "Unknown";
            }
            catch
            {
                return "Unknown";
            }
        }
    }
}
