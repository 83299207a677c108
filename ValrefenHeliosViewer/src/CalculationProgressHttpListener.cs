using Newtonsoft.Json;
using System.Net;
using System.Runtime.Versioning;
using System.Text;
using Valrefen.Core;
using System.Collections.Concurrent;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Background HTTP listener for calculation progress updates.
    /// Implements event-driven architecture with proper thread management.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class CalculationProgressHttpListener
    {
        /// <summary>
        /// The listener, the semaphore and the queue are all recreated on each StartListening and
        /// released by StopListening.
        /// </summary>
        private HttpListener? listener;
        private CancellationTokenSource? cancellationTokenSource;
        private bool isListening;
        private string? projectName;
        /// <summary>
        /// Caps the number of requests handled at once at 20; the accept loop waits until a slot is
        /// free.
        /// </summary>
        private readonly int maxConcurrentRequests = 20; // Reasonable concurrent limit
        private SemaphoreSlim? requestSemaphore;

        /// <summary>
        /// Event triggered when ICalculationProgress is received from Revit
        /// </summary>
        public event EventHandler<ICalculationProgress>? ProgressReceived;

        /// <summary>
        /// Event triggered when iCalculationProgressState is CalculationCompleted.
        /// </summary>
        public event EventHandler<CalculationCompleted>? CalculationCompleted;

        /// <summary>
        /// Event triggered when iCalculationProgressState is CalculationCompletedWithoutExport.
        /// </summary>
        public event EventHandler<CalculationCompletedWithoutExport>? CalculationCompletedWithoutExport;

        /// <summary>
        /// BlockingCollection bound of 200; when it is full, enqueueing waits at most 100 ms and
        /// then drops the event.
        /// </summary>
        private readonly int maxQueueSize = 200; // Maximum events in queue
        private System.Threading.Timer? listenerHealthCheckTimer;
        private BlockingCollection<ICalculationProgress>? eventQueue;
        private Task? eventProcessorTask;
        private CancellationTokenSource? eventProcessorCancellation;

        /// <summary>
        /// Starts the HTTP listener in the background.
        /// </summary>
        public void StartListening(string projectName)
        {
            // The name is stored even when the listener is already running, so the health check
            // restart always uses the latest project name.
            this.projectName = projectName;

            if (isListening)
                return;

            try
            {
                listener = new HttpListener();
                // Fixed port on localhost only; Start throws if another process holds the prefix,
                // and the catch below then closes the listener, leaves isListening false and
                // passes the failure on to the caller.
                listener.Prefixes.Add("http://localhost:9877/");
                listener.Start();

                cancellationTokenSource = new CancellationTokenSource();
                requestSemaphore = new SemaphoreSlim(maxConcurrentRequests, maxConcurrentRequests);

                // Initialize event queue and processor
                eventQueue = new BlockingCollection<ICalculationProgress>(maxQueueSize);
                eventProcessorCancellation = new CancellationTokenSource();
                // ProcessEventQueue itself wraps the work in Task.Run, and StartNew (unlike Task.Run)
                // does not unwrap it, so this task finishes once the inner task is started and not
                // when the queue drains.
                eventProcessorTask = Task.Factory.StartNew(() => ProcessEventQueue(eventProcessorCancellation.Token));

                // The flag is set before the accept loop starts, so that StopListening called
                // during startup still tears the listener down.
                isListening = true;

                // Start listening for requests in background
                _ = Task.Run(() => ListenForRequests(cancellationTokenSource.Token));
                
                // Start health check timer (every 10 seconds)
                StartHealthCheckTimer();
            }
            catch (Exception)
            {
                listener?.Close();
                listener = null;
                throw;
            }
        }

        /// <summary>
        /// Stops the HTTP listener.
        /// </summary>
        public void StopListening()
        {
            if (!isListening)
                return;

            try
            {
                StopHealthCheckTimer();
                // Cancellation and Stop come before the queue is completed so that no new request
                // can enqueue after CompleteAdding.
                cancellationTokenSource?.Cancel();
                listener?.Stop();
                listener?.Close();
                requestSemaphore?.Dispose();
                eventQueue?.CompleteAdding();

                // Wait for event processor to complete
                try
                {
                    // Because eventProcessorTask finishes as soon as the inner task is started,
                    // this wait returns almost at once and does not wait for the remaining events,
                    // nor for a consumer that waits on the UI thread calling this.
                    if (eventProcessorTask?.Wait(TimeSpan.FromMinutes(5)) != true)
                    {
                        eventProcessorCancellation?.Cancel();
                    }
                }
                catch
                {
                    eventProcessorCancellation?.Cancel();
                }

                // The queue is disposed while the inner consumer may still be iterating; its
                // exceptions are caught inside ProcessEventQueue.
                eventQueue?.Dispose();
                eventProcessorCancellation?.Dispose();
                isListening = false;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Main request listening loop running in background.
        /// </summary>
        private async Task ListenForRequests(CancellationToken cancellationToken)
        {

            // The loop exits when cancellation is requested or when the listener stops, for
            // example after Stop or after a failure noticed by the health check.
            while (!cancellationToken.IsCancellationRequested && listener?.IsListening == true)
            {
                try
                {
                    // GetContextAsync takes no token, so cancellation only takes effect once Stop
                    // makes this call throw.
                    var context = await listener.GetContextAsync();

                    // Acquire semaphore to limit concurrent requests
                    await requestSemaphore!.WaitAsync(cancellationToken);

                    // Process request in background task
                    _ = Task.Run(async () =>
                    {
                        try
                        {
                            // Only POST to /calculation-progress is handled; other paths get 404
                            // and other methods on this path get 405.
                            if (context.Request.Url?.AbsolutePath == "/calculation-progress")
                            {
                                if (context.Request.HttpMethod == "POST")
                                {
                                    await HandleCalculationProgressRequest(context);
                                }
                                else
                                {
                                    context.Response.StatusCode = 405; // Method Not Allowed
                                    context.Response.Close();
                                }
                            }
                            else
                            {
                                context.Response.StatusCode = 404; // Not Found
                                context.Response.Close();
                            }
                        }
                        catch (Exception)
                        {
                            try
                            {
                                context.Response.StatusCode = 500; // Internal Server Error
                                context.Response.Close();
                            }
                            catch { }
                        }
                        finally
                        {
                            try
                            {
                                // Released in finally so that every accepted request frees its
                                // slot, even if the semaphore was disposed by StopListening in the
                                // meantime.
                                requestSemaphore?.Release();
                            }
                            catch (ObjectDisposedException)
                            {
                                // Semaphore already disposed, ignore
                            }
                        }
                    }, cancellationToken);
                }
                catch (ObjectDisposedException)
                {
                    // Listener was disposed, exit gracefully
                    break;
                }
                catch (HttpListenerException httpEx)
                {
                    // Listener was stopped or connection was closed
                    if (httpEx.ErrorCode == 995) // ERROR_OPERATION_ABORTED
                    {
                        // Listener was cancelled, exit gracefully
                        break;
                    }
                }
                catch (OperationCanceledException)
                {
                    // Cancellation was requested
                    break;
                }
                catch (Exception)
                {
                    // Ignore other errors and continue
                }
            }
        }

        /// <summary>
        /// Handles POST requests to /calculation-progress endpoint.
        /// </summary>
        private async Task HandleCalculationProgressRequest(HttpListenerContext context)
        {
            string? requestBody = null;

            try
            {
                // Read request body
                StreamReader? reader = null;
                try
                {
                    // Uses the encoding declared by the request, so the sender must state its
                    // charset or the request's default encoding is used.
                    reader = new StreamReader(context.Request.InputStream, context.Request.ContentEncoding);
                    requestBody = await reader.ReadToEndAsync();
                }
                catch (HttpListenerException)
                {
                    // Connection was closed during read, exit gracefully
                    return;
                }
                catch (Exception)
                {
                    throw;
                }

                ICalculationProgress? progressMessage = null;

                // Try to deserialize as ICalculationProgress first
                if (requestBody.Contains("\"ErrorMessage\""))
                {
                    progressMessage = JsonConvert.DeserializeObject<CalculationFailed>(requestBody);
                }
                // A progress update (it carries ProgressTotal) raised at Complete has both states
                // Complete too; only the worker's own completion message counts as one.
                else if (!requestBody.Contains("\"ProgressTotal\"") && (requestBody.Contains("\"ControlState\":\"Complete\"") || requestBody.Contains("\"ControlState\":\"CompleteWithoutExport\"")) &&
                         requestBody.Contains("\"ProgressState\":\"Complete\""))
                {
                    // Distinguish based on ControlState or export status mentions
                    if (requestBody.Contains("\"ControlState\":\"CompleteWithoutExport\"") ||
                        requestBody.ToLower().Contains("not exported") || requestBody.ToLower().Contains("without export"))
                    {
                        // Any mention of "not exported" or "without export", in any letter case,
                        // anywhere in a completed message also selects the without-export type.
                        progressMessage = JsonConvert.DeserializeObject<CalculationCompletedWithoutExport>(requestBody);
                    }
                    else
                    {
                        progressMessage = JsonConvert.DeserializeObject<CalculationCompleted>(requestBody);
                    }
                }
                else if (requestBody.Contains("\"Progress\"") && requestBody.Contains("\"ProgressTotal\""))
                {
                    progressMessage = JsonConvert.DeserializeObject<CalculationProgressUpdate>(requestBody);
                }
                else
                {
                    // Anything that matches no other pattern is read as CalculationStarted, so
                    // unknown bodies only get 400 if deserialisation yields null, for example for
                    // the JSON literal null.
                    progressMessage = JsonConvert.DeserializeObject<CalculationStarted>(requestBody);
                }

                if (progressMessage != null)
                {
                    // Send HTTP response IMMEDIATELY to avoid timeouts
                    try
                    {
                        // The sender gets 200 before the event is queued, so a response of OK does
                        // not guarantee that the event will be delivered.
                        context.Response.StatusCode = 200;
                        var responseBytes = Encoding.UTF8.GetBytes("OK");
                        context.Response.ContentLength64 = responseBytes.Length;
                        await context.Response.OutputStream.WriteAsync(responseBytes, 0, responseBytes.Length);
                        await context.Response.OutputStream.FlushAsync();
                        context.Response.Close();
                    }
                    catch (Exception)
                    {
                        // Continue processing even if the response could not be sent
                    }

                    // Queue event for processing (non-blocking)
                    try
                    {
                        // The result of TryAdd is ignored, so an event dropped after 100 ms on a
                        // full queue is lost silently.
                        eventQueue.TryAdd(progressMessage, 100); // 100ms timeout, event is dropped if the queue is full
                        return; // Exit early since we already sent response
                    }
                    catch (InvalidOperationException)
                    {
                        // Queue was completed/disposed, exit gracefully
                        return;
                    }
                    catch (Exception)
                    {
                        return;
                    }
                }
                else
                {
                    context.Response.StatusCode = 400;
                    context.Response.Close();
                }
            }
            catch (HttpListenerException)
            {
                // Connection was closed, this is expected behavior
            }
            catch (Exception)
            {
                // Try to send error response if still possible
                try
                {
                    // Only tried when the output stream is still writable; after the early 200
                    // response this branch writes nothing.
                    if (context.Response.OutputStream.CanWrite)
                    {
                        context.Response.StatusCode = 500;
                        var responseBytes = Encoding.UTF8.GetBytes("Internal Server Error");
                        context.Response.ContentLength64 = responseBytes.Length;
                        context.Response.OutputStream.Write(responseBytes, 0, responseBytes.Length);
                        context.Response.OutputStream.Flush();
                        context.Response.Close();
                    }
                }
                catch
                {
                    // Ignore error if response can't be sent
                }
            }
        }

        /// <summary>
        /// Processes events from the queue in a dedicated background task.
        /// </summary>
        private Task ProcessEventQueue(CancellationToken cancellationToken)
        {
            return Task.Run(() =>
            {
                try
                {
                    // Events are raised one at a time in arrival order on this background thread,
                    // so handlers that touch UI controls must marshal to the UI thread.
                    foreach (var progressEvent in eventQueue.GetConsumingEnumerable(cancellationToken))
                    {
                        try
                        {
                            // Raise events safely with proper error handling
                            try
                            {
                                if (ProgressReceived != null)
                                {
                                    // ProgressReceived is raised for every message, including
                                    // completions, before any specific completion event.
                                    ProgressReceived?.Invoke(this, progressEvent);
                                }

                                // Trigger specific event for CalculationCompletedWithoutExport
                                if (progressEvent is CalculationCompletedWithoutExport calculationCompletedWithoutExport)
                                {
                                    if (CalculationCompletedWithoutExport != null)
                                    {
                                        CalculationCompletedWithoutExport?.Invoke(this, calculationCompletedWithoutExport);
                                    }
                                }
                                // Trigger specific event for CalculationCompleted
                                else if (progressEvent is CalculationCompleted calculationCompleted)
                                {
                                    if (CalculationCompleted != null)
                                    {
                                        CalculationCompleted?.Invoke(this, calculationCompleted);
                                    }
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                        catch (Exception)
                        {
                            // Continue processing other events
                        }
                    }
                }
                catch (OperationCanceledException)
                {
                    // Normal shutdown
                }
                catch (Exception)
                {
                }
            });
        }

        #region Health Check & Monitoring

        /// <summary>
        /// Starts the health check timer
        /// </summary>
        private void StartHealthCheckTimer()
        {
            try
            {
                // First check after 10 s, then every 10 s; callbacks run on thread-pool threads
                // and can overlap if a restart takes longer than the period.
                listenerHealthCheckTimer = new System.Threading.Timer(state => CheckListenerHealth(), null,
                    TimeSpan.FromSeconds(10), TimeSpan.FromSeconds(10));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Stops the health check timer
        /// </summary>
        private void StopHealthCheckTimer()
        {
            try
            {
                listenerHealthCheckTimer?.Dispose();
                listenerHealthCheckTimer = null;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Checks the health of the HTTP listener and restarts it when it has stopped
        /// </summary>
        private void CheckListenerHealth()
        {
            try
            {
                if (!isListening)
                {
                    return;
                }

                // Check if listener is still active
                if (listener == null || !listener.IsListening)
                {
                    // Try to restart listener
                    try
                    {
                        // The restart runs on the timer thread; StopListening disposes this timer
                        // and StartListening creates a new one.
                        StopListening();
                        // The pause gives the operating system time to release the port before the
                        // prefix is registered again.
                        Thread.Sleep(1000); // Brief pause
                        StartListening(this.projectName); // Use stored project name
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        #endregion
    }
}
