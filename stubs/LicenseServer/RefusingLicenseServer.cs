// Stand-in for the vendor's licence server (verify, renew, check out, release, unlock and update
// requests from Valrefen.Licensing.License). The real server can't be had; this one listens on
// this machine and refuses every request. Run it as LicenseServer.exe [url], or start it from a
// test; the url defaults to the VALREFEN_LICENSE_SERVER setting, else http://127.0.0.1:9880/.
using System.IO;
using System.Net;
using System.Text;

namespace Valrefen.Licensing.Stubs;

public sealed class RefusingLicenseServer : IDisposable
{
    private const string Refusal = "{\"active\":false,\"message\":\"The licence server refused the request.\"}";

    private readonly HttpListener Listener = new();

    public RefusingLicenseServer(string url)
    {
        Listener.Prefixes.Add(url.EndsWith("/") ? url : url + "/");
        Listener.Start();
        Task.Run(Serve);
    }

    private async Task Serve()
    {
        while (Listener.IsListening)
        {
            HttpListenerContext context;
            try { context = await Listener.GetContextAsync(); }
            catch (Exception) { return; }
            using (var reader = new StreamReader(context.Request.InputStream)) reader.ReadToEnd();
            var body = Encoding.UTF8.GetBytes(Refusal);
            context.Response.StatusCode = (int)HttpStatusCode.Forbidden;
            context.Response.ContentType = "application/json";
            context.Response.ContentLength64 = body.Length;
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }
    }

    public void Dispose() => Listener.Close();

    public static void Main(string[] args)
    {
        var url = args.FirstOrDefault() ?? Environment.GetEnvironmentVariable("VALREFEN_LICENSE_SERVER") ?? "http://127.0.0.1:9880/";
        using var server = new RefusingLicenseServer(url);
        Console.WriteLine($"Licence server stand-in refusing every request at {url}");
        Thread.Sleep(Timeout.Infinite);
    }
}
