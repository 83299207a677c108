using System.Diagnostics;
using System.Net;
using System.Reflection;
using System.Net.Sockets;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Licensing.Stubs;
using Valrefen.Revit;
using Xunit;
using Application = Autodesk.Revit.ApplicationServices.Application;
using Form = System.Windows.Forms.Form;

namespace ElumTools.Tests;

/// <summary>
/// Does Revit's part as RevitHost does: starts the add-in once, opens the sample model, runs commands
/// through IExternalCommand.Execute. The licence server refuses, on a free port of this machine.
/// </summary>
public sealed class RevitSession : IDisposable
{
    public readonly UIControlledApplication UIControlled;
    public readonly UIApplication UIApp;
    public readonly Result Startup;
    readonly ElumToolsApplication AddIn = new();
    readonly RefusingLicenseServer Server;

    public RevitSession()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        var port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        Environment.SetEnvironmentVariable("VALREFEN_LICENSE_SERVER", $"http://127.0.0.1:{port}/");
        Server = new RefusingLicenseServer($"http://127.0.0.1:{port}/");
        var app = new Application();
        UIControlled = new UIControlledApplication(app);
        UIApp = new UIApplication(app);
        Startup = AddIn.OnStartup(UIControlled);
    }

    public Document Open()
    {
        foreach (var open in UIApp.Application.Documents.ToList()) open.Close(false);
        var doc = UIApp.Application.OpenDocumentFile("sample.model.json");
        UIApp.ActiveUIDocument = new UIDocument(doc) { App = UIApp };
        return doc;
    }

    public Result Run(IExternalCommand command)
    {
        string message = "";
        return command.Execute(new ExternalCommandData(UIApp), ref message, new ElementSet());
    }

    delegate Result AfterLicenseCheck(ref string message, ElementSet elements);

    /// <summary>
    /// Runs a licensed command from behind the licence check: its own data, then the base command's
    /// own step after the check, as it goes on once the licence is active, inside the transaction
    /// group that a project command's run starts before the check (a result other than Succeeded
    /// rolls the group back).
    /// </summary>
    public Result RunBehindLicence(ElumToolsCommand command, params TaskDialogResult[] answers)
    {
        foreach (var answer in answers) UIHost.Answers.Enqueue(answer);
        typeof(ElumToolsCommand).GetMethod("InitializeCommandData", BindingFlags.NonPublic | BindingFlags.Instance)!
            .Invoke(command, [new ExternalCommandData(UIApp)]);
        var afterCheck = (AfterLicenseCheck)Delegate.CreateDelegate(typeof(AfterLicenseCheck), command,
            typeof(ElumToolsCommand).GetMethod("ExecuteAfterLicenseCheck", BindingFlags.NonPublic | BindingFlags.Instance)!);
        var doc = UIApp.ActiveUIDocument?.Document;
        string message = "";
        object Read(string name) => typeof(ElumToolsCommand).GetProperty(name, BindingFlags.NonPublic | BindingFlags.Instance)!.GetValue(command);
        try
        {
            using var group = (ElumToolsCommandAvailability)Read("CommandAvailablity") == ElumToolsCommandAvailability.ProjectDocument && (bool)Read("ManualTransactionMode")
                ? new TransactionGroup(doc, command.GetType().Name) : null;
            if (group is null) return afterCheck(ref message, new ElementSet());
            group.Start();
            return afterCheck(ref message, new ElementSet()) == Result.Succeeded && group.Assimilate() == TransactionStatus.Committed ? Result.Succeeded : Result.Cancelled;
        }
        finally
        {
            UIHost.Answers.Clear();
            ElumToolsCommandCache.Clear();
            ElumToolsApplication.RefreshUI(doc, UIApp.ActiveUIDocument);
        }
    }

    /// <summary>Runs the action while answer handles each form that it shows, as a user would.</summary>
    public static void Answering(Action<Form> answer, Action run)
    {
        // Forms already open (a hint of an earlier command fading out) are not the run's own.
        var seen = new HashSet<Form>(System.Windows.Forms.Application.OpenForms.Cast<Form>());
        void Idle(object sender, EventArgs e)
        {
            foreach (var form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
                if (form.Visible && seen.Add(form)) answer(form);
        }
        System.Windows.Forms.Application.Idle += Idle;
        try { run(); }
        finally { System.Windows.Forms.Application.Idle -= Idle; }
    }

    /// <summary>Every control inside control, depth first.</summary>
    public static IEnumerable<Control> Descendants(Control control) =>
        control.Controls.Cast<Control>().SelectMany(c => Descendants(c).Prepend(c));

    /// <summary>The text of Mono's message box, which keeps it in a field of its own rather than in a control.</summary>
    public static string MessageBoxText(Form form) =>
        (string)form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)!.GetValue(form);

    /// <summary>The command lines (program first) of the calculation viewers the last run started.</summary>
    public static readonly List<string[]> ViewerStarts = new();

    /// <summary>
    /// Runs the action while a child Mono process (the calculation viewer a job starts) waits for a
    /// debugger (a minute at most) before its Main, so no viewer window opens: its command line is kept
    /// in ViewerStarts, then it is ended. The test reads what was handed to it.
    /// </summary>
    public static void WithoutViewerWindow(Action run)
    {
        var options = Environment.GetEnvironmentVariable("MONO_ENV_OPTIONS");
        Environment.SetEnvironmentVariable("MONO_ENV_OPTIONS", "--debugger-agent=transport=dt_socket,address=127.0.0.1:0,server=y,suspend=y,timeout=60000");
        ViewerStarts.Clear();
        try { run(); }
        finally
        {
            Environment.SetEnvironmentVariable("MONO_ENV_OPTIONS", options);
            UIHost.Picks.Clear();
            // A child not yet past its exec still shows this process's command line, and none while its exec runs; one ended already
            // shows none too, but is a zombie (state Z) until it is reaped. Each child is waited for until it shows its own.
            static string Read(string path) { try { return File.ReadAllText(path); } catch (IOException) { return ""; } }
            var self = Read("/proc/self/cmdline");
            List<(string pid, string line)> children;
            while ((children = Directory.GetDirectories("/proc/self/task").SelectMany(t => Read(t + "/children").Split([' '], StringSplitOptions.RemoveEmptyEntries))
                .Select(pid => (pid, line: Read($"/proc/{pid}/cmdline"))).ToList()).Any(c => c.line == self || c.line == "" && !Read($"/proc/{c.pid}/stat").Contains(") Z ")))
                Thread.Sleep(50);
            foreach (var (pid, line) in children.Where(c => c.line.Contains(Path.GetFileName(typeof(Valrefen.HeliosViewer.Globals).Assembly.Location))))
            {
                ViewerStarts.Add(line.TrimEnd('\0').Split('\0').Skip(1).ToArray());
                Process.GetProcessById(int.Parse(pid)).Kill();
            }
        }
    }

    public void Dispose()
    {
        AddIn.OnShutdown(UIControlled);
        Server.Dispose();
    }
}

[CollectionDefinition("Revit")]
public class RevitCollection : ICollectionFixture<RevitSession> { }

/// <summary>
/// A command of the tests' own: renames the first wall in a transaction of its own, then ends with the
/// given result; the base command's transaction group keeps or rolls back the rename.
/// </summary>
[Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
public class RenameWallCommand(Result result) : ElumToolsProjectUnlicensedCommand
{
    protected override bool RequiresValidatedDocument => false;

    public override Result Execute()
    {
        using var transaction = new Transaction(Doc, "Rename");
        transaction.Start();
        new FilteredElementCollector(Doc).OfClass(typeof(Wall)).First().Name = "Renamed";
        transaction.Commit();
        return result;
    }
}

[Collection("Revit")]
public class ElumToolsTests(RevitSession revit)
{
    static bool Available(IExternalCommandAvailability command, UIApplication app) => command.IsCommandAvailable(app, new CategorySet());

    [Fact]
    public void StartupPutsACommandBehindEveryRibbonButton()
    {
        Assert.Equal(Result.Succeeded, revit.Startup);
        var buttons = UIFramework.RevitRibbonControl.RibbonControl.Tabs.SelectMany(t => t.Panels).Select(p => p.Owner).Where(p => p != null)
            .SelectMany(p => p.Items).SelectMany(i => i is PulldownButton d ? d.Items.Prepend(i) : new[] { i }).OfType<PushButton>().ToList();
        Assert.Contains(buttons, b => b.ClassName == "ElumTools.CreateScheduleCommand");
        Assert.All(buttons, b => Assert.True(typeof(IExternalCommand).IsAssignableFrom(typeof(ElumToolsApplication).Assembly.GetType(b.ClassName)), b.ClassName));

        revit.Open();
        Assert.Equal(Result.Succeeded, revit.Run(new HelloWorldCommand()));
    }

    [Fact]
    public void LicensedCommandIsCancelledWhileAnUnlicensedOneRuns()
    {
        var doc = revit.Open();
        Assert.Equal(RevitExtensions.ElumToolsDocumentValidation.Success, doc.ElumToolsValidateDocument());
        var dialogs = 0;
        void Close(object sender, EventArgs e)
        {
            var form = System.Windows.Forms.Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.Controls.Find("btnActivate", true).Length > 0);
            if (form is null) return;
            dialogs++;
            form.Close();
        }
        System.Windows.Forms.Application.Idle += Close;
        try { Assert.Equal(Result.Cancelled, revit.Run(new MaterialMapCommand())); }
        finally { System.Windows.Forms.Application.Idle -= Close; }
        Assert.Equal(1, dialogs);

        var lightSources = doc.Settings.Categories.get_Item(BuiltInCategory.OST_LightingFixtureSource).Id;
        var hidden = doc.ActiveView.GetCategoryHidden(lightSources);
        Assert.Equal(Result.Succeeded, revit.Run(new ToggleLightSourceVisibilityCommand()));
        Assert.NotEqual(hidden, doc.ActiveView.GetCategoryHidden(lightSources));
    }

    [Fact]
    public void AvailabilityFollowsLicenceDocumentAndInitialization()
    {
        var noDocument = new UIApplication(revit.UIApp.Application);
        Assert.True(Available(new AboutElumToolsCommand(), noDocument));
        Assert.False(Available(new ToggleLightSourceVisibilityCommand(), noDocument));

        var doc = revit.Open();
        ElumToolsApplication.RefreshUI(doc, revit.UIApp.ActiveUIDocument);
        Assert.Equal(!doc.ElumToolsInitialized(), ElumToolsApplication.InitializeProjectButton.Visible);
        Assert.False(Available(new MaterialMapCommand(), revit.UIApp));
        doc.ElumToolsValidateDocument();
        ElumToolsApplication.RefreshUI(doc, revit.UIApp.ActiveUIDocument);
        Assert.True(Available(new ToggleLightSourceVisibilityCommand(), revit.UIApp));
    }

    [Fact]
    public void TransactionGroupKeepsOnlyASucceededCommand()
    {
        var doc = revit.Open();
        Wall Wall() => new FilteredElementCollector(doc).OfClass(typeof(Wall)).Cast<Wall>().First();
        var name = Wall().Name;

        Assert.Equal(Result.Failed, revit.Run(new RenameWallCommand(Result.Failed)));
        Assert.Equal(name, Wall().Name);
        Assert.Equal(Result.Succeeded, revit.Run(new RenameWallCommand(Result.Succeeded)));
        Assert.Equal("Renamed", Wall().Name);
    }

    [Fact]
    public void ValidationInitializesThenUpgradesAnOlderProject()
    {
        var doc = revit.Open();
        Assert.False(doc.ElumToolsInitialized());

        Assert.Equal(RevitExtensions.ElumToolsDocumentValidation.Success, doc.ElumToolsValidateDocument());
        Assert.True(doc.ElumToolsInitialized());
        Assert.Equal(typeof(ElumToolsApplication).Assembly.GetName().Version, doc.ElumToolsVersion());

        var info = doc.ProjectInformationElumTools();
        using (var transaction = new Transaction(doc, "Older"))
        {
            transaction.Start();
            info.ProjectVersion(new ElumToolsVersionInfo { Versions = { new() { Version = new Version(1, 0), TimeStampUtc = DateTime.UtcNow } } });
            transaction.Commit();
        }
        Assert.Equal(RevitExtensions.ElumToolsDocumentValidation.Success, doc.ElumToolsValidateDocument());
        Assert.Equal(typeof(ElumToolsApplication).Assembly.GetName().Version, doc.ElumToolsVersion());
    }
}

[Collection("Revit")]
public class ViewModeTests(RevitSession revit)
{
    [Fact]
    public void ModeCommandSetsTheActiveViewsMode()
    {
        var doc = revit.Open();
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new EmergencyModeCommand()));
        Assert.Equal(CalculationMode.Emergency, doc.ActiveView.GetCalculationMode());
    }
}
