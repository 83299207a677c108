/*
 * Sends JSON event messages over HTTP to a listener on the local machine, one event type per
 * public method. The async methods build a payload stamped with the current UTC time and post it
 * through one shared HttpClient. The synchronous methods start the same send on the thread pool
 * and return without waiting. Any failure is swallowed, so callers never see an error.
 */
using Valrefen.HeliosViewer;
using System;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;

namespace Valrefen.Revit;

public class ModelChangeNotificationService
{
    /// <summary>
    /// One static client is reused for every post rather than created per call.
    /// </summary>
    private static readonly HttpClient HttpClient = new HttpClient();
    private const string LocalhostUrl = "http://localhost:9876/model-changed";

    public static async Task NotifyModelChangedAsync(string documentId, string calculationId)
    {
        await SendNotificationAsync(ModelChangeHttpListener.ModelChangeEventType.ModelChanged, documentId, calculationId);
    }

    public static async Task NotifyModelChangedBlockedAsync(string documentId, string calculationId)
    {
        await SendNotificationAsync(ModelChangeHttpListener.ModelChangeEventType.ModelChangedBlocked, documentId, calculationId);
    }

    public static async Task NotifyProjectClosedAsync(string documentId)
    {
        // Project events carry no calculation id, so that payload field is null.
        await SendNotificationAsync(ModelChangeHttpListener.ModelChangeEventType.ProjectClosed, documentId, null);
    }

    public static async Task NotifyProjectOpenedAsync(string documentId)
    {
        await SendNotificationAsync(ModelChangeHttpListener.ModelChangeEventType.ProjectOpened, documentId, null);
    }

    private static async Task SendNotificationAsync(ModelChangeHttpListener.ModelChangeEventType eventType, string documentId, string calculationId)
    {
        try
        {
            var payload = new ModelChangePayload
            {
                EventType = eventType,
                DocumentId = documentId,
                CalculationId = calculationId,
                Timestamp = DateTime.UtcNow
            };

            var jsonContent = new StringContent(
                Newtonsoft.Json.JsonConvert.SerializeObject(payload),
                Encoding.UTF8,
                "application/json");

            // The response is not inspected, so a listener that answers with an error status is
            // treated the same as success.
            await HttpClient.PostAsync(LocalhostUrl, jsonContent);
        }
        catch (Exception)
        {
            // Silently fail if the listener isn't available
        }
    }

    public static void NotifyModelChanged(string documentId, string calculationId)
    {
        // The returned task is discarded, so the caller cannot await it or observe when it
        // completes.
        Task.Run(() => NotifyModelChangedAsync(documentId, calculationId));
    }

    public static void NotifyProjectClosed(string documentId)
    {
        Task.Run(() => NotifyProjectClosedAsync(documentId));
    }

    public static void NotifyProjectOpened(string documentId)
    {
        Task.Run(() => NotifyProjectOpenedAsync(documentId));
    }

    private class ModelChangePayload
    {
        public ModelChangeHttpListener.ModelChangeEventType EventType { get; set; }
        public string DocumentId { get; set; }
        public string CalculationId { get; set; }
        public DateTime Timestamp { get; set; }
    }
}
