/*
 * Posts calculation lifecycle messages as JSON to one HTTP endpoint under a configurable base
 * address; the messages are started, progress, completed, completed without export and failed.
 * Each public Send method fills a message object with this sender's instance id and the caller's
 * values, putting "Unknown" in place of a missing calculation id, control state or progress state.
 * It then hands the message to a shared retry loop, which tries up to five POSTs with doubling
 * delays and then gives up quietly. Every public method also swallows its own exceptions, so
 * callers never see a send fail.
 */
using System.Net.Http;
using System.Runtime.Versioning;
using System.Text;
using Newtonsoft.Json;

namespace Valrefen.HeliosViewer
{
    [SupportedOSPlatform("windows")]
    public class CalculationProgressSender
    {
        /// <summary>
        /// Created once per sender and reused for every POST. The 10-second timeout set in the
        /// constructor bounds each single attempt, not the whole retry sequence.
        /// </summary>
        private readonly HttpClient _httpClient;
        private readonly string _baseUrl;
        /// <summary>
        /// Stamped on every message so the receiver can tell which sender produced it; it stays
        /// fixed for the lifetime of this object.
        /// </summary>
        private readonly string _instanceId;
        /// <summary>
        /// With the 100 ms initial delay, the waits between attempts are 100, 200, 400 and 800 ms,
        /// 1.5 s in total, with no wait after the fifth try.
        /// </summary>
        private const int MaxRetries = 5;
        private const int InitialRetryDelayMs = 100;

        public CalculationProgressSender(string baseUrl = "http://localhost:9877", string instanceId = null)
        {
            _baseUrl = baseUrl;
            // Without an explicit id, each sender gets a fresh random GUID, so two senders created
            // without ids report as different instances.
            _instanceId = instanceId ?? Guid.NewGuid().ToString();
            _httpClient = new HttpClient();
            _httpClient.Timeout = TimeSpan.FromSeconds(10);
        }

        public async Task SendProgressUpdateAsync(string filePath, double progress, double progressTotal, string message, string calculationId = null, string controlState = null, string progressState = null)
        {
            var calcId = calculationId ?? "Unknown";

            // Any exception is swallowed here, including one thrown by JSON serialization before
            // the retry loop starts, so the returned task completes without error.
            try
            {
                var progressMessage = new CalculationProgressUpdate
                {
                    InstanceId = _instanceId,
                    FilePath = filePath,
                    CalculationId = calcId,
                    Progress = progress,
                    ProgressTotal = progressTotal,
                    Message = message,
                    ControlState = controlState ?? "Unknown",
                    ProgressState = progressState ?? "Unknown"
                };

                await SendRequestAsync("/calculation-progress", progressMessage);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Posted to the same endpoint as every other message type, so on the wire only the
        /// serialized fields set the message kinds apart.
        /// </summary>
        public async Task SendCalculationCompletedAsync(string filePath, string message, string calculationId = null, string controlState = null, string progressState = null)
        {
            var calcId = calculationId ?? "Unknown";

            try
            {
                var progressMessage = new CalculationCompleted
                {
                    InstanceId = _instanceId,
                    FilePath = filePath,
                    CalculationId = calcId,
                    Message = message,
                    ControlState = controlState ?? "Unknown",
                    ProgressState = progressState ?? "Unknown"
                };

                await SendRequestAsync("/calculation-progress", progressMessage);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Same fields as the completed message; the wrapper sends this variant instead when
        /// automatic finalization is off.
        /// </summary>
        public async Task SendCalculationCompletedWithoutExportAsync(string filePath, string message, string calculationId = null, string controlState = null, string progressState = null)
        {
            var calcId = calculationId ?? "Unknown";

            try
            {
                var progressMessage = new CalculationCompletedWithoutExport
                {
                    InstanceId = _instanceId,
                    FilePath = filePath,
                    CalculationId = calcId,
                    Message = message,
                    ControlState = controlState ?? "Unknown",
                    ProgressState = progressState ?? "Unknown"
                };

                await SendRequestAsync("/calculation-progress", progressMessage);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Carries both a short errorMessage and a readable message; the wrapper also uses it to
        /// report a canceled run.
        /// </summary>
        public async Task SendCalculationFailedAsync(string filePath, string errorMessage, string message, string calculationId = null, string controlState = null, string progressState = null)
        {
            var calcId = calculationId ?? "Unknown";

            try
            {
                var progressMessage = new CalculationFailed
                {
                    InstanceId = _instanceId,
                    FilePath = filePath,
                    CalculationId = calcId,
                    ErrorMessage = errorMessage,
                    Message = message,
                    ControlState = controlState ?? "Unknown",
                    ProgressState = progressState ?? "Unknown"
                };

                await SendRequestAsync("/calculation-progress", progressMessage);
            }
            catch (Exception)
            {
            }
        }

        public async Task SendCalculationStartedAsync(string filePath, string calculationId = null, string controlState = null, string progressState = null)
        {
            var calcId = calculationId ?? "Unknown";

            try
            {
                var progressMessage = new CalculationStarted
                {
                    InstanceId = _instanceId,
                    FilePath = filePath,
                    CalculationId = calcId,
                    ControlState = controlState ?? "Unknown",
                    ProgressState = progressState ?? "Unknown"
                };

                await SendRequestAsync("/calculation-progress", progressMessage);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Serializes once and posts the same JSON on every attempt, building a new StringContent
        /// each time. Any non-success status, timeout, connection error or other exception counts
        /// as a failed attempt. After the fifth failure the method returns normally, so the caller
        /// cannot tell a lost message from a delivered one.
        /// </summary>
        private async Task SendRequestAsync(string endpoint, ICalculationProgress message)
        {
            var json = JsonConvert.SerializeObject(message);
            var url = _baseUrl + endpoint;
            var messageType = message.GetType().Name;
            var calcId = message.CalculationId;
            
            // Worst case with every attempt timing out: 5 × 10 s of timeouts + 1.5 s of delays ≈
            // 51.5 s before the method returns.
            for (int attempt = 1; attempt <= MaxRetries; attempt++)
            {
                bool shouldRetry = false;
                
                try
                {
                    var content = new StringContent(json, Encoding.UTF8, "application/json");
                    var attemptNum = attempt;
                    var contentLength = json.Length;
                    
                    var response = await _httpClient.PostAsync(url, content);
                    
                    // Any 2xx status ends the loop at once, with no further attempts.
                    if (response.IsSuccessStatusCode)
                    {

                        return;
                    }
                    else
                    {
                        var statusCode = response.StatusCode;
                        var reasonPhrase = response.ReasonPhrase;

                        _ = $"HTTP {statusCode}: {reasonPhrase}";

                    }
                    shouldRetry = true;
                }
                catch (TaskCanceledException timeoutEx)
                {
                    var timeoutMsg = $"TIMEOUT - Request timed out: {timeoutEx.Message}";

                    // HttpClient reports its Timeout as a TaskCanceledException, so the branch
                    // above covers attempts that ran past 10 seconds.
                    shouldRetry = true;
                }
                catch (HttpRequestException httpEx)
                {
                    var errorMsg = $"CONNECTION ERROR - {httpEx.Message}";

                    shouldRetry = true;
                }
                catch (Exception e)
                {
                    var errorType = e.GetType().Name;
                    var errorMsg = $"UNEXPECTED ERROR - {errorType}: {e.Message}";

                    shouldRetry = true;
                }
                
                // No delay after the last attempt, so the method returns as soon as the fifth try
                // fails.
                if (shouldRetry && attempt < MaxRetries)
                {
                    // Doubles per attempt: attempt 1 gives 100 × 2^0 = 100 ms, attempt 2 gives 200
                    // ms, attempt 4 gives 800 ms.
                    var delayMs = InitialRetryDelayMs * (int)Math.Round(Math.Pow(2, attempt - 1));

                    await Task.Delay(delayMs);
                }
            }

        }

        /// <summary>
        /// Releases the shared HttpClient. Sends made afterwards fail inside the retry loop and are
        /// swallowed like any other failure.
        /// </summary>
        public void Dispose()
        {
            _httpClient?.Dispose();
        }
    }
}
