/*
 * Runs Globals' private command-line parsing on a chosen argument list and reads the static fields
 * it fills. HandleCommandLine swaps the process's arguments through Mono's embedding API and
 * invokes the parser by reflection. It then restores both the arguments and the UI culture, so
 * each test starts from the host's command line and culture.
 */
using System.Globalization;
using System.Reflection;
using System.Runtime.InteropServices;
using Valrefen.HeliosViewer;
using Xunit;

namespace ValrefenHeliosViewer.Tests;

/// <summary>
/// Globals.Main's reading of its command line: the test hands the process the command line that a
/// launch gives it, and runs the program's own parsing step on it.
/// </summary>
public class CommandLineTests
{
    private const BindingFlags Hidden = BindingFlags.NonPublic | BindingFlags.Static;

    // Mono's embedding API: sets the arguments Environment.GetCommandLineArgs returns.
    [DllImport("__Internal")]
    private static extern int mono_runtime_set_main_args(int argc, string[] argv);

    private static object Get(string name) => typeof(Globals).GetField(name, Hidden).GetValue(null);

    private static void Run(string name) => typeof(Globals).GetMethod(name, Hidden).Invoke(null, null);

    /// <summary>
    /// Parses the arguments as the process's command line; returns the UI culture parsing set.
    /// </summary>
    internal static string HandleCommandLine(params string[] arguments)
    {
        var original = Environment.GetCommandLineArgs();
        var culture = Thread.CurrentThread.CurrentUICulture;
        // Environment.GetCommandLineArgs lists the program first, so the assembly path is put in
        // front and the parser finds the arguments where a launch would place them.
        var parsed = new[] { typeof(Globals).Assembly.Location }.Concat(arguments).ToArray();
        mono_runtime_set_main_args(parsed.Length, parsed);
        try
        {
            Run("HandleCommandLineArguments");
            // The culture is read inside the try, before the finally block puts the caller's
            // culture back.
            return Thread.CurrentThread.CurrentUICulture.Name;
        }
        finally
        {
            mono_runtime_set_main_args(original.Length, original);
            Thread.CurrentThread.CurrentUICulture = culture;
        }
    }

    [Fact]
    public void NamedArguments_SetTheModeAndRunOptions_AndTheFirstOfARepeatedNameWins()
    {
        var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
        var environment = Path.Combine(folder, "room.wld");
        File.WriteAllText(environment, "");
        var batch = Path.Combine(folder, "batch.json");
        // Backslashes are doubled so that a Windows path stays valid inside the JSON string; the
        // file maps one group, Room, to the world file.
        File.WriteAllText(batch, $"{{ \"Room\": \"{environment.Replace("\\", "\\\\")}\" }}");

        // As LaunchHeliosViewerInstance writes it: the caller's settings path comes before the viewer's own.
        var culture = HandleCommandLine(folder, "HeliosViewerSettingsPath=first.settings", "ProgramMode=CalculationExplorer", "ParentProductName=ElumTools",
            "ParentProductVersion=3.1.0.0", "AutoCalc=False", "AutoExit=True", "HeliosViewerSettingsPath=second.settings",
            "ResultsOutputFolder=out=1", $"EnvironmentFilePathsJsonFile={batch}", "CurrentCulture=de-DE");
        // This runs after parsing, as Main runs it, and turns ParentProductName and
        // ParentProductVersion into the product name and version checked below.
        Run("InitializeProductAndVersion");

        Assert.Equal("de-DE", culture);
        Assert.Equal(environment, Get("CommandFilePath"));
        Assert.Equal(Globals.Mode.CalculationExplorer, Globals.ProgramMode);
        Assert.Equal("first.settings", Get("HeliosViewerSettingsPath"));
        // Only the first '=' splits a name from its value, so out=1 keeps its own sign; AutoSave
        // is asserted true even though no argument names it.
        Assert.Equal("out=1", Get("ResultsOutputFolder"));
        Assert.Equal((false, true, true), ((bool)Get("AutoCalc"), (bool)Get("AutoExit"), (bool)Get("AutoSave")));
        Assert.Equal(new Dictionary<string, string> { ["Room"] = environment }, Globals.BatchCalculationGroups);
        Assert.Equal(("ElumTools", new Version(3, 1, 0, 0)), (Globals.ProductNameId, Globals.ProductVersion));
    }

    [Fact]
    public void MissingOrUnknownValues_FallBackToTheViewerAndItsDefaults()
    {
        // The folder named here is never created, ProgramMode names no mode, and the culture asked
        // for is not the one that results; each case lands on the fallback asserted below.
        var culture = HandleCommandLine(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()), "ProgramMode=Explorer", "CurrentCulture=fr-FR");

        Assert.Equal("en-US", culture);
        Assert.Null(Get("CommandFilePath"));
        Assert.Equal(Globals.Mode.CalculationViewer, Globals.ProgramMode);
        Assert.Equal((true, true, true, false, false), ((bool)Get("AutoCalc"), (bool)Get("AutoSave"), (bool)Get("AutoFinalize"), (bool)Get("AutoExit"), (bool)Get("AutoCleanUp")));
        Assert.Equal(new Version(0, 0, 0, 0), Globals.ParentProductVersion);
        Assert.Equal("http://localhost:9877", Get("ProgressCommunicationUrl"));
    }
}
