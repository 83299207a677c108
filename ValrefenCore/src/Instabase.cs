/*
 * Connects the application to a remote photometric file service. Launch sends a probe request and
 * opens one of two web pages in the browser depending on whether the probe gets a response.
 * GetValrefenDexFromPhotometricFileUrl asks the service for a supplier file's download address,
 * downloads the file to a temporary path and parses it. Every failure in that fetch path is
 * returned as a ValrefenDexData carrying an error instead of being thrown.
 */
#nullable enable

using Valrefen.Core.ValrefenDex;
using static Valrefen.Core.ValrefenDex.ValrefenDexData;

namespace Valrefen.Core;

public static class Instabase
{
    /// <summary>
    /// Prefix that GetRelativeUrl strips from incoming URLs to get the path the service expects.
    /// </summary>
    private static readonly Uri BasePhotometricFileUrl = new("https://" + HostName + "/IITC/suppliers/");
    public static string HostName => "photometry.vendor.example";

    public static void Launch(string installationId, bool reset)
    {
        // The probe's result picks which page opens; in both branches the reset flag appends the
        // same extra query parameter.
        if (IsUrlAvailable(" https://www.vendor.example/online.php"))
        {
            Web.OpenWithBrowser("https://www.vendor.example/index.php?id=8-IITC&" + installationId + (reset ? "&reset=4" : ""));
            return;
        }

        Web.OpenWithBrowser("https://" + HostName + "/IITC/?" + installationId + (reset ? "&reset=4" : ""));
    }

    /// <summary>
    /// Any exception, from a malformed URI to an HTTP error status or a network failure, makes this
    /// return false.
    /// </summary>
    private static bool IsUrlAvailable(string url)
    {
        try
        {
            System.Net.WebRequest.Create(new Uri(url)).GetResponse().Close();
            return true;
        }
        catch
        {
            return false;
        }
    }

    public static ValrefenDexData GetValrefenDexFromPhotometricFileUrl(Uri url)
    {
        try
        {
            string relativeUrl = GetRelativeUrl(url);
            // The service replies with the real download address in the body; if that text is not
            // a valid URI, the Uri constructor throws and the catch below handles it.
            var result = Web.Get("https://" + HostName + "/IITC2/Home/GetIESFile?myIESFilePath=" + relativeUrl);
            Uri fileUrl = new(result.GetResponseString());
            if (fileUrl.IsWellFormedOriginalString())
            {
                string fileName = Path.GetTempFileName();
                if (Web.DownloadFileSynchronous(fileUrl.AbsoluteUri, fileName))
                {
                    // The content is read into memory before the temporary file is deleted and the
                    // text is parsed.
                    string data = File.ReadAllText(fileName);
                    File.Delete(fileName);
                    return Parse(data);
                }
            }
            // Reached when the returned address is not well formed or the download reports
            // failure.
            return CreateWithErrors(new ValrefenDexError($"Could not get data from URL:  {url}"));
        }
        catch (Exception e)
        {
            return CreateWithErrors(new ValrefenDexError($"Could not get data from URL:  {url}", e.ToString()));
        }
    }

    private static string GetRelativeUrl(Uri url) => StringExtensions.RemoveLeft(url.ToString(), BasePhotometricFileUrl.ToString());
    private static string GetRelativeFilePath(Uri url) => Path.Combine(GetRelativeUrl(url).Split('/').Skip(1).ToArray());
}
