/*
 * Wraps simple HTTP GET, POST, browser launch and file download calls. Get can keep response
 * bodies in a static dictionary shared by all callers and guarded by locks. POST, browser and
 * download failures are logged and returned as null or false, but GET errors are passed on to the
 * caller.
 */
using System.Net;

namespace Valrefen.Core;

public static class Web
{
    private static readonly Dictionary<string, string> Cache = new();

    /// <summary>
    /// A GET response's body; with cache set, a URL already read is not fetched again.
    /// </summary>
    public static Response Get(string url, bool cache = false)
    {
        // Only the lookup is locked, and the download runs outside the lock. Two callers asking
        // for the same URL at once may both fetch it, and the later write replaces the cached
        // text.
        lock (Cache)
        {
            if (cache && Cache.TryGetValue(url, out var cached)) return new Response(cached);
        }
        using var client = new WebClient();
        // Exceptions from the download are not caught here and reach the caller.
        var text = client.DownloadString(url);
        if (cache)
            lock (Cache) Cache[url] = text;
        return new Response(text);
    }

    /// <summary>
    /// Posts the data as XML and returns the trimmed response, or null on failure.
    /// </summary>
    public static string Post(string url, string data, bool ignoreErrors)
    {
        try
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "POST";
            request.ContentType = "text/xml";
            // With null data the POST is sent without writing a body.
            if (data is not null)
                using (var writer = new StreamWriter(request.GetRequestStream()))
                    writer.Write(data);
            using var response = request.GetResponse();
            using var reader = new StreamReader(response.GetResponseStream());
            return reader.ReadToEnd().Trim();
        }
        catch (Exception e)
        {
            // All exceptions end here, so callers must check for null. ignoreErrors only turns off
            // the logging.
            if (!ignoreErrors) e.Log("Error posting web request:  " + url);
            return null;
        }
    }

    public static void OpenWithBrowser(string url)
    {
        try
        {
            // UseShellExecute lets the shell open the URL with its registered handler rather than
            // treating it as an executable.
            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(url) { UseShellExecute = true });
        }
        catch (Exception e)
        {
            e.Log("Could not open:  " + url);
        }
    }

    public static bool DownloadFileSynchronous(this string sourceUri, string destinationFilePath)
    {
        try
        {
            using var client = new WebClient();
            // An existing file at the destination path is overwritten by WebClient.DownloadFile.
            client.DownloadFile(sourceUri, destinationFilePath);
            return true;
        }
        catch (Exception e)
        {
            e.Log("Could not download file:" + Environment.NewLine + sourceUri);
            return false;
        }
    }

    /// <summary>
    /// Forwards to the plain download, so no UI is shown.
    /// </summary>
    public static bool DownloadFileSynchronousWithUI(string sourceUri, string destinationFilePath) => DownloadFileSynchronous(sourceUri, destinationFilePath);

    public class Response
    {
        private readonly string Text;

        internal Response(string text)
        {
            Text = text;
        }

        public string GetResponseString() => Text;
    }
}
