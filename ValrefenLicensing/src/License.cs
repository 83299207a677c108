using System.Diagnostics;
using System.IO;
using System.Net.Http;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Windows.Forms;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ValrefenLicensing.Tests")]

namespace Valrefen.Licensing;

/// <summary>
/// The licence of one product. The key is kept in a plain file in the shared licensing folder;
/// whether it is active is only ever what the licence server last answered. The server's address
/// is read from the environment variable <see cref="ServerUrlVariable"/>.
/// </summary>
/// <remarks>
/// Only the product, version, renewal mode, process and the ids travel with the settings files;
/// the server's answer does not, so a stored licence is inactive until the server is asked again.
/// </remarks>
[DataContract(Namespace = "")]
public class License
{
    internal const string ServerUrlVariable = "VALREFEN_LICENSE_SERVER";
    internal const string DefaultServerUrl = "http://127.0.0.1:9880/";

    // ValrefenFileSystem.SharedLicensingFolder: CommonApplicationData\<company>\Subscription.
    private static readonly string KeyFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Contoso Photometrics", "Subscription");

    private static readonly HttpClient Client = new() { Timeout = TimeSpan.FromSeconds(10) };

    [DataMember(Name = "Version")] private string _Version;
    [DataMember(Name = "RenewalMode")] private RenewalMode _RenewalMode;
    [DataMember(Name = "ProcessName")] private string _ProcessName;
    private string _Key;
    private DateTime? LeaseExpires;
    private DateTime? RenewAfter;

    public License(LicensedProduct licensedProduct, Version version, RenewalMode renewalMode, string processName)
    {
        LicensedProduct = licensedProduct;
        _Version = version?.ToString();
        _RenewalMode = renewalMode;
        _ProcessName = processName;
    }

    public event EventHandler LicenseChanged;

    [DataMember] public LicensedProduct LicensedProduct { get; private set; }

    [DataMember] public string InstallationId { get; private set; }

    [DataMember] public string InstabaseId { get; private set; }

    public string ProductNameFullVersion => $"{LicensedProduct} {_Version}";

    /// <summary>True only while the server's last answer was yes.</summary>
    public bool IsActive { get; private set; }

    /// <summary>Active, or inactive only since a lease the server granted has not yet run out.</summary>
    public bool IsAssumedActive => IsActive || DateTime.UtcNow < LeaseExpires;

    public bool IsMultiUser { get; private set; }

    public bool IsCheckedOut { get; private set; }

    public bool RenewalRequired => IsActive && DateTime.UtcNow >= RenewAfter;

    public UpdateType UpdateType { get; private set; }

    public bool UpdateRequired { get; private set; }

    /// <summary>The server's last message, or why it could not be asked.</summary>
    internal string StatusMessage { get; private set; }

    private string KeyFilePath => Path.Combine(KeyFolder, LicensedProduct + ".key");

    private static Uri ServerUrl
    {
        get
        {
            var url = Environment.GetEnvironmentVariable(ServerUrlVariable);
            url = string.IsNullOrWhiteSpace(url) ? DefaultServerUrl : url.Trim();
            return new Uri(url.EndsWith("/") ? url : url + "/");
        }
    }

    /// <summary>Reads the key saved by an earlier activation; the server is not asked.</summary>
    public void LoadExisting()
    {
        if (File.Exists(KeyFilePath)) _Key = File.ReadAllText(KeyFilePath).Trim();
    }

    /// <summary>Asks the server to verify the key and opens the licence dialog if it does not.</summary>
    public void Verify()
    {
        Activate(_Key);
        if (!IsActive) Show();
    }

    public void RenewSilently() => Apply(Request("renew", _Key));

    /// <summary>Renews, and opens the licence dialog when the licence has lapsed.</summary>
    public void Renew()
    {
        RenewSilently();
        if (!IsActive) Show();
    }

    /// <summary>Returns the seat or activation to the server.</summary>
    public void Release()
    {
        if (!IsActive) return;
        StatusMessage = Request("release", _Key).Message;
        IsActive = false;
        IsCheckedOut = false;
        LeaseExpires = null;
        LicenseChanged?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>Frees the lock a parent product holds for this process.</summary>
    public void Unlock() => StatusMessage = Request("unlock", _Key).Message;

    public void Show()
    {
        using var form = new LicenseForm(this);
        form.ShowDialog();
    }

    public void CheckForUpdatesAndValidateVersion()
    {
        var reply = Request("update", _Key);
        UpdateType = reply.UpdateType;
        UpdateRequired = reply.UpdateRequired;
    }

    public void LaunchCheckForUpdatesWebPage()
    {
        Process.Start(new Uri(ServerUrl, $"updates?product={LicensedProduct}&version={_Version}").AbsoluteUri);
    }

    /// <summary>Asks the server to activate the key (check out a seat of a multi-user licence); the key is saved only when it says yes.</summary>
    internal void Activate(string key)
    {
        Apply(Request(IsMultiUser ? "checkout" : "verify", key));
        if (!IsActive) return;
        _Key = key;
        Directory.CreateDirectory(KeyFolder);
        File.WriteAllText(KeyFilePath, key);
    }

    private void Apply(LicenseServerReply reply)
    {
        var now = DateTime.UtcNow;
        IsActive = reply.Active;
        IsMultiUser = reply.MultiUser;
        IsCheckedOut = reply.Active && reply.CheckedOut;
        LeaseExpires = reply.Active ? now.AddSeconds(reply.LeaseSeconds) : LeaseExpires;
        RenewAfter = reply.Active ? now.AddSeconds(reply.RenewAfterSeconds) : null;
        InstallationId = reply.InstallationId ?? InstallationId;
        InstabaseId = reply.InstabaseId ?? InstabaseId;
        StatusMessage = reply.Message;
        LicenseChanged?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>
    /// Posts the licence to the server. Only a success status whose answer says active is a yes;
    /// a refusal, an error or no answer at all is a no.
    /// </summary>
    private LicenseServerReply Request(string action, string key)
    {
        var fields = new Dictionary<string, string>
        {
            ["product"] = LicensedProduct.ToString(),
            ["version"] = _Version ?? "",
            ["renewalMode"] = _RenewalMode.ToString(),
            ["process"] = _ProcessName ?? "",
            ["machine"] = Environment.MachineName,
            ["installationId"] = InstallationId ?? "",
            ["key"] = key ?? ""
        };
        try
        {
            var url = new Uri(ServerUrl, action);
            using var content = new FormUrlEncodedContent(fields);
            using var response = Task.Run(() => Client.PostAsync(url, content)).GetAwaiter().GetResult();
            var body = Task.Run(() => response.Content.ReadAsStringAsync()).GetAwaiter().GetResult();
            using var stream = new MemoryStream(Encoding.UTF8.GetBytes(body));
            var reply = (LicenseServerReply)new DataContractJsonSerializer(typeof(LicenseServerReply)).ReadObject(stream);
            reply.Active &= response.IsSuccessStatusCode;
            return reply;
        }
        catch (Exception e)
        {
            return new LicenseServerReply { Message = $"The licence server at {ServerUrl} could not be asked: {e.GetBaseException().Message}" };
        }
    }

    /// <summary>The licence server's JSON answer.</summary>
    [DataContract]
    private class LicenseServerReply
    {
        [DataMember(Name = "active")] public bool Active;
        [DataMember(Name = "multiUser")] public bool MultiUser;
        [DataMember(Name = "checkedOut")] public bool CheckedOut;
        [DataMember(Name = "leaseSeconds")] public double LeaseSeconds;
        [DataMember(Name = "renewAfterSeconds")] public double RenewAfterSeconds;
        [DataMember(Name = "updateType")] public UpdateType UpdateType;
        [DataMember(Name = "updateRequired")] public bool UpdateRequired;
        [DataMember(Name = "installationId")] public string InstallationId;
        [DataMember(Name = "instabaseId")] public string InstabaseId;
        [DataMember(Name = "message")] public string Message;
    }
}
