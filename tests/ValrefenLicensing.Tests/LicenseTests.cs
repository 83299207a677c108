/*
 * Tests how License behaves against a loopback address chosen per test: one test runs a server
 * that refuses renewal, one has no server at all, and one round-trips a License through the XML
 * serializer. Each server test first points License at a free port through an environment
 * variable, then builds a new license and checks its state flags and status message.
 */
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Serialization;
using Valrefen.Licensing;
using Valrefen.Licensing.Stubs;
using Xunit;

namespace ValrefenLicensing.Tests;

public class LicenseTests
{
    /// <summary>
    /// Port 0 lets the operating system pick a free port, and the listener stops before returning,
    /// so nothing listens there. The URL goes into a process-wide environment variable, which
    /// License reads.
    /// </summary>
    private static string FreeLoopbackUrl()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        var port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        Environment.SetEnvironmentVariable(License.ServerUrlVariable, $"http://127.0.0.1:{port}/");
        return $"http://127.0.0.1:{port}/";
    }

    private static License ViewerLicense() => new(LicensedProduct.HeliosBatchCalc, new Version(3, 1, 0, 7), RenewalMode.ProcessOrMachine, "Valrefen.HeliosViewer");

    [Fact]
    public void RefusedRenewalLeavesLicenseInactive()
    {
        using var server = new RefusingLicenseServer(FreeLoopbackUrl());
        var license = ViewerLicense();
        var changes = 0;
        license.LicenseChanged += (sender, e) => changes++;

        // The viewer's check: load the key from disk, renew silently, then read IsActive.
        license.LoadExisting();
        license.RenewSilently();

        Assert.False(license.IsActive);
        Assert.False(license.IsAssumedActive);
        Assert.False(license.RenewalRequired);
        Assert.Contains("refused the request", license.StatusMessage);
        // Loading and then renewing together raise LicenseChanged exactly once.
        Assert.Equal(1, changes);
    }

    [Fact]
    public void AbsentServerLeavesLicenseInactive()
    {
        // Only the variable is set, so renewal and the update check reach a port with no listener.
        FreeLoopbackUrl();
        var license = ViewerLicense();

        license.RenewSilently();
        license.CheckForUpdatesAndValidateVersion();

        Assert.False(license.IsActive);
        Assert.Equal(UpdateType.None, license.UpdateType);
        Assert.Contains("could not be asked", license.StatusMessage);
    }

    [Fact]
    public void LicenseRoundTripsThroughTheSettingsSerializer()
    {
        // HeliosViewerSettings are written with the DataContractSerializer (XML).
        var serializer = new DataContractSerializer(typeof(License));
        using var stream = new MemoryStream();
        serializer.WriteObject(stream, new License(LicensedProduct.ElamentsSoftware2D, new Version(2, 4, 1, 0), RenewalMode.AnyFuture, string.Empty));
        // Rewinding is required, or ReadObject would start at the end of the written XML.
        stream.Position = 0;

        var license = (License)serializer.ReadObject(stream);

        Assert.Equal(LicensedProduct.ElamentsSoftware2D, license.LicensedProduct);
        // The full name is the product name, a space, then all four version parts.
        Assert.Equal("ElamentsSoftware2D 2.4.1.0", license.ProductNameFullVersion);
        Assert.False(license.IsActive);
    }
}
