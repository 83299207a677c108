using Newtonsoft.Json;
using System.Net;
using System.Text;

namespace Valrefen.HeliosViewer;

/// <summary>
/// HTTP listener service for handling model change notifications.
/// </summary>
[System.Runtime.Versioning.SupportedOSPlatform("windows")]
public class ModelChangeHttpListener
{
    private HttpListener? listener;

    private CancellationTokenSource? cancellationTokenSource;

    private bool isListening;

    private string? projectName;

    /// <summary>
    /// Event raised when the model has changed.
    /// </summary>
    public event EventHandler<ModelChangeEventArgs>? ModelChanged;

    /// <summary>
    /// Event raised when the model has changed but sync is blocked.
    /// </summary>
    public event EventHandler<ModelChangeEventArgs>? ModelChangedBlocked;

    /// <summary>
    /// Event raised when a project is closed.
    /// </summary>
    public event EventHandler<ProjectClosedEventArgs>? ProjectClosed;

    /// <summary>
    /// Event raised when a project is opened.
    /// </summary>
    public event EventHandler<ProjectOpenedEventArgs>? ProjectOpened;

    /// <summary>
    /// Event types for model change notifications.
    /// </summary>
    public enum ModelChangeEventType
    {
        /// <summary>
        /// Model has changed.
        /// </summary>
        ModelChanged,

        /// <summary>
        /// Model has changed but sync is blocked.
        /// </summary>
        ModelChangedBlocked,

        /// <summary>
        /// Project is closed.
        /// </summary>
        ProjectClosed,

        /// <summary>
        /// Project is opened.
        /// </summary>
        ProjectOpened
    }

    /// <summary>
    /// Starts the HTTP listener for model change notifications.
    /// </summary>
    /// <param name="projectName">The name of the current project.</param>
    public void StartListening(string projectName)
    {
        // The project name is stored even when already listening, so a repeat call only updates
        // the name and never opens a second listener.
        this.projectName = projectName;

        if (this.isListening)
        {
            return;
        }

        try
        {
            this.listener = new HttpListener();
            // The port is fixed, so only one listener per machine can bind this prefix; a second
            // instance fails in Start, closes its listener and is silently left not listening.
            this.listener.Prefixes.Add("http://localhost:9876/");
            this.listener.Start();

            this.cancellationTokenSource = new CancellationTokenSource();
            // The flag is set only after Start succeeds, so a failed start leaves the object ready
            // for another attempt.
            this.isListening = true;

            // The loop runs in the background; StartListening returns before any request is
            // handled.
            _ = Task.Run(() => this.ListenForRequests(this.cancellationTokenSource.Token));
        }
        catch (Exception ex)
        {
            this.listener?.Close();
            this.listener = null;
        }
    }

    /// <summary>
    /// Stops the HTTP listener.
    /// </summary>
    public void StopListening()
    {
        if (!this.isListening)
        {
            return;
        }

        try
        {
            // Cancelling first stops the loop from taking another turn; stopping the listener then
            // ends the pending GetContextAsync.
            this.cancellationTokenSource?.Cancel();
            this.listener?.Stop();
            this.listener?.Close();
            // If Stop or Close throws, the flag stays true and later calls to StartListening
            // return early.
            this.isListening = false;
        }
        catch (Exception ex)
        {
        }
    }

    /// <summary>
    /// Listens for incoming HTTP requests.
    /// </summary>
    /// <param name="cancellationToken">Cancellation token.</param>
    private async Task ListenForRequests(CancellationToken cancellationToken)
    {
        // The loop ends either on cancellation or once the listener is no longer listening.
        while (!cancellationToken.IsCancellationRequested && this.listener?.IsListening == true)
        {
            try
            {
                // Requests are handled one at a time, so a slow event handler delays every later
                // notice.
                HttpListenerContext context = await this.listener.GetContextAsync();
                if (context.Request.Url?.AbsolutePath == "/model-changed" && context.Request.HttpMethod == "POST")
                {
                    await this.HandleModelChangeRequest(context);
                }
                else
                {
                    // Any path or method other than POST /model-changed gets 404 without its body
                    // being read.
                    context.Response.StatusCode = 404;
                    context.Response.Close();
                }
            }
            catch (ObjectDisposedException)
            {
                // Closing the listener disposes it, which ends the pending wait; this is the
                // normal way the loop exits.
                break;
            }
            catch (Exception ex)
            {
            }
        }
    }

    /// <summary>
    /// Handles incoming model change requests.
    /// </summary>
    /// <param name="context">The HTTP context.</param>
    private async Task HandleModelChangeRequest(HttpListenerContext context)
    {
        try
        {
            using StreamReader reader = new(context.Request.InputStream, context.Request.ContentEncoding);
            string json = await reader.ReadToEndAsync();
            // An empty or null body deserialises to null and is still answered with 200.
            ModelChangePayload? payload = JsonConvert.DeserializeObject<ModelChangePayload>(json);

            if (payload != null)
            {
                // Event handlers run on this background thread, not the UI thread.
                switch (payload.EventType)
                {
                    case ModelChangeEventType.ProjectClosed:
                        // Only the document id is passed on for open and close; CalculationId is
                        // ignored.
                        this.ProjectClosed?.Invoke(this, new ProjectClosedEventArgs(payload.DocumentId));
                        break;

                    case ModelChangeEventType.ProjectOpened:
                        this.ProjectOpened?.Invoke(this, new ProjectOpenedEventArgs(payload.DocumentId));
                        break;

                    case ModelChangeEventType.ModelChanged:
                        this.ModelChanged?.Invoke(this, new ModelChangeEventArgs(payload.DocumentId, payload.CalculationId));
                        break;

                    case ModelChangeEventType.ModelChangedBlocked:
                        this.ModelChangedBlocked?.Invoke(this, new ModelChangeEventArgs(payload.DocumentId, payload.CalculationId));
                        break;
                }
            }

            // Send success response
            context.Response.StatusCode = 200;
            byte[] buffer = Encoding.UTF8.GetBytes("OK");
            context.Response.ContentLength64 = buffer.Length;
            await context.Response.OutputStream.WriteAsync(buffer, 0, buffer.Length);
        }
        catch (Exception ex)
        {
            // A failure in parsing or in any event handler is reported to the sender as 500.
            context.Response.StatusCode = 500;
        }
        finally
        {
            // Closing here sends the response in every case, including after an error.
            context.Response.Close();
        }
    }

    /// <summary>
    /// JSON payload for model change events.
    /// </summary>
    private class ModelChangePayload
    {
        /// <summary>
        /// Type of model change event.
        /// </summary>
        public ModelChangeEventType EventType { get; set; }

        /// <summary>
        /// Document ID.
        /// </summary>
        public string? DocumentId { get; set; }

        /// <summary>
        /// Calculation ID.
        /// </summary>
        public string? CalculationId { get; set; }

        /// <summary>
        /// Timestamp of the change.
        /// </summary>
        public DateTime Timestamp { get; set; }
    }
}

/// <summary>
/// Event arguments for model change events.
/// </summary>
public class ModelChangeEventArgs : EventArgs
{
    /// <summary>
    /// Document ID that changed.
    /// </summary>
    public string? DocumentId { get; set; }

    /// <summary>
    /// Calculation ID that changed.
    /// </summary>
    public string? CalculationId { get; set; }

    public ModelChangeEventArgs(string? documentId, string? calculationId)
    {
        this.DocumentId = documentId;
        this.CalculationId = calculationId;
    }
}

/// <summary>
/// Event arguments for project closed events.
/// </summary>
public class ProjectClosedEventArgs : EventArgs
{
    /// <summary>
    /// Document ID that was closed.
    /// </summary>
    public string? DocumentId { get; set; }

    public ProjectClosedEventArgs(string? documentId)
    {
        this.DocumentId = documentId;
    }
}

/// <summary>
/// Event arguments for project opened events.
/// </summary>
public class ProjectOpenedEventArgs : EventArgs
{
    /// <summary>
    /// Document ID that was opened.
    /// </summary>
    public string? DocumentId { get; set; }

    public ProjectOpenedEventArgs(string? documentId)
    {
        this.DocumentId = documentId;
    }
}
