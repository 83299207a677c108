using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.HeliosViewer;
using Valrefen.Licensing;
using Valrefen.Licensing.Stubs;
using Xunit;

namespace ValrefenHeliosViewer.Tests;

/// <summary>
/// The viewer's jobs, run as Globals.Main runs them: its state is set as the command line sets it,
/// and each job starts from the step that follows the licence check.
/// </summary>
public class ViewerTests
{
    private const BindingFlags Hidden = BindingFlags.NonPublic | BindingFlags.Static;

    private static void Set(string name, object value) => typeof(Globals).GetField(name, Hidden).SetValue(null, value);

    private static object Run(string name) => typeof(Globals).GetMethod(name, Hidden).Invoke(null, null);

    /// <summary>
    /// A copy of the example environment in its own folder, as the calculation writes beside it.
    /// </summary>
    private static string ExampleEnvironment()
    {
        var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
        foreach (var file in Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example")))
        {
            File.Copy(file, Path.Combine(folder, Path.GetFileName(file)));
        }
        return Path.Combine(folder, "room.wld");
    }

    private static void StartHiddenCalculation(string environment, bool progressCommunication)
    {
        Set("ProgramMode", Globals.Mode.HiddenCalculation);
        Set("CommandFilePath", environment);
        Set("AutoCalc", true);
        Set("AutoSave", true);
        Set("AutoExit", false);
        Set("AutoFinalize", true);
        Set("ProgressCommunicationEnabled", progressCommunication);
        Set("ProgressCommunicationUrl", "http://localhost:9877");
        Set("ProgressInstanceId", Guid.NewGuid().ToString());
        Set("Helios", new HeliosStandalone());
        Run("RunProgram");
    }

    private static IEnumerable<string> Texts(Control parent) => parent.Controls.Cast<Control>().SelectMany(x => new[] { x.Text }.Concat(Texts(x)));

    [Fact]
    public void RefusedLicence_StopsTheRunWithInvalidLicense()
    {
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        var url = $"http://127.0.0.1:{((IPEndPoint)probe.LocalEndpoint).Port}/";
        probe.Stop();
        Environment.SetEnvironmentVariable("VALREFEN_LICENSE_SERVER", url);
        using var server = new RefusingLicenseServer(url);
        Set("ProgramMode", Globals.Mode.HiddenCalculation);
        Set("HeliosViewerSettings", new HeliosViewerSettings { License = new License(LicensedProduct.HeliosBatchCalc, new Version(1, 0, 0, 0), RenewalMode.ProcessOrMachine, "Valrefen.HeliosViewer") });
        string message = null;

        // The message is a modal dialog: read it and close it from its own message loop.
        void Close(object sender, EventArgs e)
        {
            var form = Application.OpenForms.Cast<Form>().LastOrDefault();
            if (form is null) return;
            Application.Idle -= Close;
            message = form.Text + ": " + string.Join(" ", Texts(form));
            form.Close();
        }
        Application.Idle += Close;

        Assert.False((bool)Run("InitializeLicense"));
        Assert.StartsWith("Invalid License", message);
        Assert.Contains("HiddenCalculation cannot be used without a valid license.", message);
    }

    [Fact]
    public void HiddenCalculation_CalculatesAndSavesTheSolution()
    {
        var environment = ExampleEnvironment();

        StartHiddenCalculation(environment, false);

        Assert.True(File.Exists(Path.ChangeExtension(environment, ".rsf")));
    }

    [Fact]
    public void HiddenCalculation_ReportsStartAndCompletionToTheProgressListener()
    {
        var environment = ExampleEnvironment();
        var received = new List<ICalculationProgress>();
        var listener = new CalculationProgressHttpListener();
        listener.ProgressReceived += (sender, e) => { lock (received) received.Add(e); };
        listener.StartListening("Example");
        try
        {
            StartHiddenCalculation(environment, true);

            // AutoFinalize on: the worker reports a completion with export.
            var deadline = DateTime.UtcNow.AddSeconds(20);
            while (DateTime.UtcNow < deadline && !received.OfType<CalculationCompleted>().Any())
            {
                Thread.Sleep(100);
            }
            lock (received)
            {
                Assert.IsType<CalculationStarted>(received.First());
                Assert.Equal(Path.ChangeExtension(environment, ".env"), received.OfType<CalculationCompleted>().Single().FilePath);
                Assert.Empty(received.OfType<CalculationCompletedWithoutExport>());
            }
        }
        finally
        {
            listener.StopListening();
        }
    }

    [Fact]
    public void ModelChangeListener_RaisesTheEventThePostNames()
    {
        var listener = new ModelChangeHttpListener();
        var blocked = new TaskCompletionSource<ModelChangeEventArgs>();
        listener.ModelChangedBlocked += (sender, e) => blocked.TrySetResult(e);
        listener.StartListening("Example");
        try
        {
            using var client = new HttpClient();
            var posted = client.PostAsync("http://localhost:9876/model-changed", new StringContent("{\"EventType\":\"ModelChangedBlocked\",\"DocumentId\":\"doc-1\"}", Encoding.UTF8, "application/json")).Result;
            var other = client.GetAsync("http://localhost:9876/model-changed").Result;

            Assert.Equal(HttpStatusCode.OK, posted.StatusCode);
            Assert.True(blocked.Task.Wait(TimeSpan.FromSeconds(10)));
            Assert.Equal("doc-1", blocked.Task.Result.DocumentId);
            Assert.Equal(HttpStatusCode.NotFound, other.StatusCode);
        }
        finally
        {
            listener.StopListening();
        }
    }

    [Fact]
    public void CalculationManager_ListsTheBatchAndClearsOnlyWaitingRows()
    {
        var environment = ExampleEnvironment();
        var task = new CalculationTask("calc-1", "layer-1", "Example Project", Path.ChangeExtension(environment, ".env"), Path.GetDirectoryName(environment));
        new ValrefenDataContractSerializer<CalculationTask>().SaveFile(new Version(1, 0, 0, 0), task, Path.ChangeExtension(environment, ".task"));
        var groups = new Dictionary<string, string> { ["Room"] = environment, ["Room copy"] = environment };

        using var manager = new HeliosCalculationManager(groups, new HeliosViewerSettings(), null);
        var rows = ((BatchCalculationPresenter)typeof(HeliosCalculationManager).GetField("__presenter", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(manager)).Model.Rows;
        var states = new RowStateManager(manager);
        states.UpdateQueueStatus(rows[0], 1, 2);
        states.UpdateStarting(rows[1], 2, 2);
        states.ClearQueueStatusIfWaiting(rows);

        Assert.Equal("Calculation Manager - Example Project", manager.Text);
        Assert.Equal(new[] { "Room", "Room copy" }, rows.Select(x => x.Name));
        Assert.DoesNotContain("Waiting", rows[0].CalculationProgress);
        Assert.Equal("Starting... (2 of 2)", rows[1].CalculationState);
    }

    [Fact]
    public void AnnualDaylight_KeepsNamedViewsAndImportsThoseOfAnotherEnvironment()
    {
        Run("InitializeOpenGL");
        var first = ExampleEnvironment();
        using (var form = new AnnualDaylightForm(new HeliosStandalone(), first, new HeliosViewerSettings()))
        {
            form.RenameView(form.AddView(), "Entrance");
            form.AddView();
            new ValrefenDataContractSerializer<AnnualDaylightData> { SerializationMode = Mode.JsonDotNetJson }.SaveFile(new Version(1, 0, 0, 0), form.Data, form.DataFilePath);
        }

        using var other = new AnnualDaylightForm(new HeliosStandalone(), ExampleEnvironment(), new HeliosViewerSettings());
        other.AddView();
        other.ImportSettings(Path.Combine(Path.GetDirectoryName(first), "AnnualDaylightData.settings"), true, false);

        Assert.Equal(new[] { "Entrance", "View 1", "View 2" }, other.Data.ViewSettings.Keys.OrderBy(x => x));
    }
}
