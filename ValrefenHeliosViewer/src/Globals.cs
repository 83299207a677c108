/*
 * Acts as the process entry point and shared static state for a viewer that runs in one of five
 * modes. Main parses the command line into static fields, derives the product identity and file
 * system, loads viewer settings and checks a license. Only when that check returns true does it
 * create the Helios calculator, select legacy OpenGL and open the mode's form or run a headless
 * calculation. Its finally block writes the calculation task update, copies results to an output
 * folder, optionally deletes the environment folder, and releases the license for some modes.
 * LaunchHeliosViewerInstance builds the same name=value arguments to start another copy of this
 * executable.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using System.Threading;
using System.Windows.Forms;
using Valrefen.Core;
using Valrefen.Core.Serialization;
using Valrefen.Graphics.OpenGL;
using Valrefen.Helios;
using Valrefen.Licensing;
using Valrefen.UI;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;

namespace Valrefen.HeliosViewer;

/// <summary>
/// Holds only static members, and the private constructor prevents instances. Each field is written
/// once during Main's start-up sequence and read by later steps, so the order of calls in Main
/// matters.
/// </summary>
[SupportedOSPlatform("windows")]
public sealed class Globals
{
    // Fendavex Specific
    public const string AnnualDaylightProductName = "Fendavex";

    // Settings Folders
    internal const string SettingsFolderPath = "Settings";

    // Settings File Names
    internal const string CalculationViewerFormSettingsFileName = "CalculationViewerForm.settings";
    internal const string LayoutAssistantFormSettingsFileName = "LayoutAssistantForm.settings";
    internal const string CalculationSettingsFormSettingsFileName = "CalculationSettingsForm.settings";
    internal const string CalculationSummaryFormSettingsFileName = "CalculationSummaryForm.settings";
    internal const string ContourSettingsFormSettingsFileName = "ContourSettingsForm.settings";

    internal const string AnnualDaylightApplicationSettingsFileName = "ApplicationSettings.settings";
    internal const string AnnualDaylightDataSettingsFileName = "AnnualDaylightData.settings";
    internal const string AnnualDaylightReportSettingsFileName = "ReportSettings.settings";
    internal const string AnnualDaylightLocalResultsSettingsLibraryFileName = "ResultsSettingsLibrary.settings";

    // Enums
    internal static Mode ProgramMode;

    // Helios/Calculation
    private static HeliosStandalone Helios;

    /// <summary>
    /// Resolved from the second command-line argument by GetEnvironmentFilePath. It stays null when
    /// that argument names neither an existing file nor a folder holding a .wld file, and it is
    /// passed on unchanged to the forms and the hidden calculation.
    /// </summary>
    private static string CommandFilePath;

    // HeliosViewer Settings
    private static string HeliosViewerSettingsPath;

    /// <summary>
    /// Never null after LoadHeliosViewerSettings, which substitutes a default instance.
    /// InitializeLicense and InitializeHelios read it without a null check, so they must run after
    /// that method.
    /// </summary>
    private static HeliosViewerSettings HeliosViewerSettings;

    // Versioning
    private static string HeliosFilePath;

    /// <summary>
    /// Together with HeliosFilePath and HeliosDate, this decides which HeliosStandalone constructor
    /// InitializeHelios uses; the parameterless one is chosen only when all three are empty.
    /// </summary>
    private static string HeliosVersion;

    private static string HeliosDate;

    // Automatic Mode Variables
    private static bool AutoCalc;

    /// <summary>
    /// Passed to the viewer and layout forms; in hidden mode it is consulted only after a
    /// calculation, where it saves an .rsf file next to the command file.
    /// </summary>
    private static bool AutoSave;

    /// <summary>
    /// Defaults to false, unlike AutoCalc and AutoSave, so a hidden calculation stays open unless
    /// the argument says otherwise.
    /// </summary>
    private static bool AutoExit;

    /// <summary>
    /// Defaults to false. When true, Main deletes the environment folder's files and then the
    /// folder itself, but only after output copying has reported success.
    /// </summary>
    private static bool AutoCleanUp;

    /// <summary>
    /// Defaults to true and is copied onto Helios twice: once in InitializeHelios and again in
    /// PerformHiddenCalculation.
    /// </summary>
    private static bool AutoFinalize; // Should calc points and set viewlocations be removed before output?

    // Output Location (Only Available in Automatic Mode)
    private static string ResultsOutputFolder;

    // Single Thread for Calc Points
    private static bool SingleThreadedCalcPoints;

    // Progress Communication
    private static bool ProgressCommunicationEnabled;

    /// <summary>
    /// Falls back to a localhost URL when the argument is absent, and is used only when
    /// ProgressCommunicationEnabled is true.
    /// </summary>
    private static string ProgressCommunicationUrl;

    /// <summary>
    /// Falls back to a fresh GUID per process, so two launches without an explicit id never share
    /// one.
    /// </summary>
    private static string ProgressInstanceId;

    /// <summary>
    /// Initialize
    /// </summary>
    private Globals()
    {
    }

    /// <summary>
    /// Filled only when an EnvironmentFilePathsJsonFile argument was given and every entry in that
    /// file passed validation; otherwise it stays null.
    /// </summary>
    public static List<string> BatchCalculationFiles { get; set; }
    /// <summary>
    /// Holds the deserialized JSON dictionary itself. Its values are the paths copied into
    /// BatchCalculationFiles, and the whole dictionary is what CalculationExplorer mode hands to
    /// its form.
    /// </summary>
    public static Dictionary<string, string> BatchCalculationGroups { get; set; }

    /// <summary>
    /// Product Names
    /// </summary>
    public static string CompanyNameId
    {
        get
        {
            return "Northwind Lumen";
        }
    }

    public static string CompanyName
    {
        get
        {
            return "Northwind Lumen, Inc.";
        }
    }

    internal static string ProductFullName
    {
        get
        {
            return $"{ProductNameId} {AssemblyData.FileVersion.Major} Release {AssemblyData.FileVersion.Minor}";
        }
    }

    internal static string ProductNameFullVersion
    {
        get
        {
            return $"{ProductNameId} {AssemblyData.FileVersion}";
        }
    }

    internal static string ProductDocumentationFolderPath
    {
        get
        {
            // Resolved relative to the folder holding the assembly, not the current working
            // directory.
            return Path.Combine(Path.GetDirectoryName(AssemblyData.Location), "Documentation");
        }
    }

    /// <summary>
    /// Null unless the ParentProductName argument was supplied. When set, it replaces the assembly
    /// product name as ProductNameId in the non-daylight modes, and its value chooses the license
    /// path in ValidateLicense.
    /// </summary>
    internal static string ParentProductNameId { get; set; }

    internal static Version ParentProductVersion { get; set; }

    // Fendavex
    internal static string AnnualDaylightLicenseBannerImageFilePath
    {
        get
        {
            return Path.Combine(Path.GetDirectoryName(AssemblyData.Location), "Images", "Fendavex_LicenseBanner.jpg");
        }
    }

    /// <summary>
    /// Cache Session Data and References
    /// </summary>
    internal static License License { get; set; }

    /// <summary>
    /// Created by InitializeSettings from CompanyNameId, ProductNameId and ProductVersion, so it
    /// reflects whatever product identity InitializeProductAndVersion chose.
    /// AutomaticFileSystemCleanup reads its temporary folder.
    /// </summary>
    internal static ValrefenFileSystem FileSystem { get; set; }

    /// <summary>
    /// Get Program Mode name
    /// </summary>
    internal static string ProgramModeName()
    {
        // Returns readable spaced names for display; any value outside the five members falls back
        // to the assembly title.
        switch (ProgramMode)
        {
            case Mode.CalculationViewer:
                {
                    return "Calculation Viewer";
                }

            case Mode.LayoutAssistant:
                {
                    return "Layout Assistant";
                }

            case Mode.AnnualDaylight:
                {
                    return "Annual Daylight";
                }

            case Mode.HiddenCalculation:
                {
                    return "Hidden Calculation";
                }

            case Mode.CalculationExplorer:
                {
                    return "Calculation Explorer";
                }

            default:
                {
                    return AssemblyData.Title;
                }
        }
    }

    /// <summary>
    /// Main Entry for Calculation Program
    /// OpenGL programs need to have the STA attribute
    /// </summary>
    [STAThread]
    public static void Main()
    {
        // The order below is required. Argument parsing fixes ProgramMode and the parent product,
        // which decide the product identity used to build the file system, and the license is read
        // from the loaded settings. Helios, OpenGL and the program itself start only when the
        // license check returns true.
        try
        {
            // User Interface
            Valrefen.UI.Globals.EnableDefaultShowExceptionCallback();
            Valrefen.UI.Globals.EnableDefaultValrefenProfilerShowReportCallback();
            Valrefen.Core.EnumResourceConverterModule.ResourceManager = Valrefen.Core.Properties.Resources.ResourceManager;

            // Command Line Arguments
            HandleCommandLineArguments();

            // Product
            InitializeProductAndVersion();

            // Settings
            LoadHeliosViewerSettings();

            // Must follow InitializeProductAndVersion, because the file system is keyed on
            // ProductNameId and ProductVersion.
            InitializeSettings();

            // License
            if (InitializeLicense())
            {
                // Helios
                InitializeHelios();

                // OpenGL
                InitializeOpenGL();

                // Program
                RunProgram();
            }
        }
        catch (Exception e)
        {
            // Logs and swallows any start-up or run failure so the cleanup below still runs. Paths
            // that call Environment.Exit end the process without running finally blocks, so they
            // skip this cleanup.
            e.Log("Calculation program error.");
        }
        finally
        {
            // Finalize Helios Calculation Task
            if (Helios?.Task is not null & ProgramMode != Mode.CalculationExplorer)
            {
                // Skipped in CalculationExplorer mode, and whenever Helios or its task is null,
                // for example when the license check returned false and InitializeHelios never
                // ran.
                Helios.WriteCalculationTaskUpdateFile();
            }

            // Copy Output
            var outputCopied = true;
            // outputCopied starts true, so when no output folder was requested, cleanup depends on
            // AutoCleanUp alone.
            if (!ResultsOutputFolder.IsNullOrEmpty())
            {
                outputCopied = CopyOutputFiles();
            }

            // Cleanup Enviornment if AutoCleanup enabled and output was copied
            if (AutoCleanUp && outputCopied)
            {
                // Files are deleted before the folder because Directory.Delete without the
                // recursive flag fails on a non-empty folder. Both results are discarded, so a
                // failed cleanup goes unreported.
                _ = DeleteEnviornmentFiles();
                _ = DeleteEnviornmentFolder();
            }

            // Release License
            switch (ProgramMode)
            {
                // Only AnnualDaylight and values outside the named modes release the license here.
                // The other four modes leave it untouched, including the license created on the
                // parent-product path.
                case Mode.AnnualDaylight:
                    License?.Release();
                    break;

                case Mode.HiddenCalculation:
                case Mode.CalculationViewer:
                case Mode.LayoutAssistant:
                case Mode.CalculationExplorer:
                    break;

                default:
                    License?.Release();
                    break;
            }
        }
    }

    /// <summary>
    /// Set Settings and Data from Command Line Arguments
    /// </summary>
    private static void HandleCommandLineArguments()
    {
        // Any exception, such as a non-boolean flag value or a malformed ParentProductVersion,
        // jumps to the catch below. Every field assigned after the failing line then keeps its
        // default of false or null, including the UI culture.
        try
        {
            // Get Command Line Arguments
            string[] arguments = Environment.GetCommandLineArgs();

            // Create Hash Set
            var argumentDict = new Dictionary<string, string>();

            // Process Arguments
            for (int argumentIndex = 0, loopTo = arguments.Length - 1; argumentIndex <= loopTo; argumentIndex++)
            {
                // First Argument is Program Path
                if (argumentIndex != 0)
                {
                    // Second Argument is ALWAYS a valid EnvironmentFilePath
                    if (argumentIndex == 1)
                    {
                        // Index 0 is the executable path. Index 1 is always treated as the
                        // environment path, even when it has the name=value form, and a missing or
                        // invalid path leaves CommandFilePath null.
                        CommandFilePath = GetEnvironmentFilePath(arguments[argumentIndex]);
                    }
                    // Other arguments are in form "ParameterName=Parameter"
                    else
                    {
                        // Splits at the first '=' only, so "ResultsOutputFolder=C:\a=b" yields the
                        // name ResultsOutputFolder and the value C:\a=b. An argument with no '='
                        // gets a null value.
                        string[] argumentData = arguments[argumentIndex].Split("=".ToCharArray(), 2);
                        string parameterName = argumentData[0];

                        string parameterValue = null;
                        if (argumentData.Count() == 2)
                        {
                            parameterValue = argumentData[1];
                        }

                        // Names are matched case-sensitively and the first occurrence wins; later
                        // duplicates are ignored. LaunchHeliosViewerInstance relies on this for
                        // HeliosViewerSettingsPath.
                        if (!argumentDict.ContainsKey(parameterName))
                        {
                            argumentDict.Add(parameterName, parameterValue);
                        }
                    }
                }
            }

            // Hidden
            HeliosFilePath = argumentDict.GetValueOrDefaultValrefen("HeliosFilePath"); // What version of Helios should I load?
            HeliosVersion = argumentDict.GetValueOrDefaultValrefen("HeliosVersion"); // What Helios version should I pretend to be for the calculations?
            HeliosDate = argumentDict.GetValueOrDefaultValrefen("HeliosDate"); // What Helios date should I pretend to be for the calculations?
            // With no ProgramMode argument, the text "Invalid" is parsed; it matches no Mode
            // member, so the mode comes from InitializeProgramMode. That fallback is evaluated
            // even when the argument is present.
            ProgramMode = argumentDict
                .GetValueOrDefaultValrefen("ProgramMode", "Invalid")
                .ParseEnumOrDefault(InitializeProgramMode()); // Should the program be HiddenCalculation Or NoGUI Or Default mode?

            // Automated
            AutoCalc = Conversions.ToBoolean(argumentDict.GetValueOrDefaultValrefen("AutoCalc", true.ToString()));
            // Conversions.ToBoolean accepts text such as True or False, which is what
            // bool.ToString() and LaunchHeliosViewerInstance produce. Unrecognised text throws and
            // ends argument handling through the catch.
            AutoSave = Conversions.ToBoolean(argumentDict.GetValueOrDefaultValrefen("AutoSave", true.ToString()));
            AutoExit = Conversions.ToBoolean(argumentDict.GetValueOrDefaultValrefen("AutoExit", false.ToString()));
            AutoFinalize = Conversions.ToBoolean(argumentDict.GetValueOrDefaultValrefen("AutoFinalize", true.ToString()));
            AutoCleanUp = Conversions.ToBoolean(argumentDict.GetValueOrDefaultValrefen("AutoCleanUp", false.ToString()));

            // Automated - Output is an Enviorment file folder
            ResultsOutputFolder = argumentDict.GetValueOrDefaultValrefen("ResultsOutputFolder");

            // Parent Product + Version
            ParentProductNameId = argumentDict.GetValueOrDefaultValrefen("ParentProductName");
            ParentProductVersion = new Version(argumentDict.GetValueOrDefaultValrefen("ParentProductVersion", "0.0.0.0"));

            // HeliosViewerSettings
            HeliosViewerSettingsPath = argumentDict.GetValueOrDefaultValrefen("HeliosViewerSettingsPath");

            // Single Threaded Calc Points (for multi calculationg to not over saturate computer)
            SingleThreadedCalcPoints = Conversions.ToBoolean(argumentDict.GetValueOrDefaultValrefen("SingleThreadedCalcPoints", "False"));

            // Progress Communication (for real-time progress updates from calculator)
            ProgressCommunicationEnabled = Conversions.ToBoolean(argumentDict.GetValueOrDefaultValrefen("ProgressCommunicationEnabled", "False"));
            ProgressCommunicationUrl = argumentDict.GetValueOrDefaultValrefen("ProgressCommunicationUrl", "http://localhost:9877");
            ProgressInstanceId = argumentDict.GetValueOrDefaultValrefen("ProgressInstanceId", Guid.NewGuid().ToString());

            // Batch calculation file path
            var batchFilePath = argumentDict.GetValueOrDefaultValrefen("EnvironmentFilePathsJsonFile");

            // Scan remaining args for the batch file if not found yet
            foreach (var arg in arguments)
            {
                // This raw scan runs over every argument, including the program path, compares the
                // prefix case-insensitively and strips surrounding quotes. The first match
                // overrides the value read from the dictionary.
                if (arg.StartsWith("EnvironmentFilePathsJsonFile=", StringComparison.OrdinalIgnoreCase))
                {
                    batchFilePath = arg.Substring("EnvironmentFilePathsJsonFile=".Length).Trim('"');
                    break;
                }
            }

            // Validate: CalculationExplorer mode requires the batch file
            if (ProgramMode == Mode.CalculationExplorer && string.IsNullOrEmpty(batchFilePath))
            {
                // CalculationExplorer needs the batch dictionary for its form, so without it the
                // process ends with exit code 1. Environment.Exit skips pending finally blocks,
                // including Main's.
                _ = MessageBox.Show("Batch calculation mode requires the EnvironmentFilePathsJsonFile argument.",
                    "Missing Batch File", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Environment.Exit(1);
            }

            if (!string.IsNullOrEmpty(batchFilePath))
            {
                if (!File.Exists(batchFilePath))
                {
                    _ = MessageBox.Show($"Batch calculation file not found: {batchFilePath}",
                        "File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Environment.Exit(1);
                }

                var json = File.ReadAllText(batchFilePath);
                if (string.IsNullOrWhiteSpace(json))
                {
                    _ = MessageBox.Show($"Batch calculation file is empty: {batchFilePath}",
                        "Empty File", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Environment.Exit(1);
                }

                Dictionary<string, string> dict = null;
                try
                {
                    // The file must be a JSON object whose values are path strings; any other
                    // shape throws, the message shows the parser's text, and the process ends.
                    dict = JsonConvert.DeserializeObject<Dictionary<string, string>>(json);
                }
                catch (Exception ex)
                {
                    _ = MessageBox.Show($"Batch calculation file is not a valid dictionary: {batchFilePath}{Environment.NewLine}{ex.Message}",
                        "Invalid File Format", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Environment.Exit(1);
                }

                // A JSON null literal deserializes to null and {} to an empty dictionary; both end
                // the process.
                if (dict == null || dict.Count == 0)
                {
                    _ = MessageBox.Show($"Batch calculation file does not contain any batch entries: {batchFilePath}",
                        "Empty Batch", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Environment.Exit(1);
                }

                // Every value must name an existing file, and blank values count as missing. All
                // offending entries are listed, one "key: value" per line, in a single message
                // before exiting.
                var missingFiles = dict.Where(kvp => string.IsNullOrWhiteSpace(kvp.Value) || !File.Exists(kvp.Value)).ToList();
                if (missingFiles.Count > 0)
                {
                    var missingSummary = string.Join(Environment.NewLine, missingFiles.Select(kvp => $"{kvp.Key}: {kvp.Value}"));
                    _ = MessageBox.Show($"The following batch calculation files are missing or invalid:{Environment.NewLine}{missingSummary}",
                        "Missing Files", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Environment.Exit(1);
                }

                // Both properties are assigned only after every check has passed, so they are
                // either fully valid or null.
                BatchCalculationFiles = dict.Values.ToList();
                BatchCalculationGroups = dict;
            }

            // Current Culture
            string CurrentCulture = argumentDict.GetValueOrDefaultValrefen("CurrentCulture", "en-US");

            // Set it only if known
            switch (CurrentCulture ?? "") // Force no warning
            {
                // Only en-US and de-DE are honoured; any other culture name falls back to en-US
                // without notice. Only the UI culture changes, so number and date formatting keep
                // the system culture.
                case "en-US":
                case "de-DE":
                    {
                        Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(CurrentCulture);

                        break;
                    }

                default:
                    {
                        Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo("en-US");

                        break;
                    }
            }
        }
        catch (Exception e)
        {
            // Logs without rethrowing, so Main carries on with whatever fields were set before the
            // failure.
            e.Log("Could not handle command line arguments.");
        }
    }

    /// <summary>
    /// Validate Environment File Path
    /// </summary>
    private static string GetEnvironmentFilePath(string genericPath)
    {
        // Null or empty input yields null rather than an exception.
        if (string.IsNullOrEmpty(genericPath))
        {
            return null;
        }

        // Folder provided
        if (Directory.Exists(genericPath))
        {
            var di = new DirectoryInfo(genericPath);

            // Look for first AGI32 file
            var fis = di.GetFiles("*.wld");
            // Returns the first .wld file that GetFiles reports from the top level only, in
            // whatever order the file system gives. A folder with no match falls through to null.
            foreach (var fi in fis)
            {
                return fi.FullName;
            }
        }
        // File provided
        else if (File.Exists(genericPath))
        {
            var fi = new FileInfo(genericPath);
            // Turns a relative path into a full path against the current directory.
            return fi.FullName;
        }

        // Nothing found
        return null;
    }

    #region Initialize

    private static Mode InitializeProgramMode()
    {
        // Decides only the fallback used when no valid ProgramMode argument was given. An assembly
        // whose product equals AnnualDaylightProductName starts in AnnualDaylight; any other
        // starts in CalculationViewer.
        if (AssemblyData.Product == AnnualDaylightProductName)
        {
            return Mode.AnnualDaylight;
        }
        else
        {
            return Mode.CalculationViewer;
        }
    }

    private static void InitializeProductAndVersion()
    {
        // Modes not listed here, which means values outside the enum, keep the property
        // initializers: the fixed product id and the assembly file version.
        switch (ProgramMode)
        {
            case Mode.HiddenCalculation:
            case Mode.CalculationViewer:
            case Mode.LayoutAssistant:
            case Mode.CalculationExplorer:
                {
                    // Import True Product + Version from Parent Product + Version
                    ProductNameId = ParentProductNameId ?? AssemblyData.Product;
                    ProductVersion = ParentProductVersion ?? AssemblyData.FileVersion;
                    break;
                }

            case Mode.AnnualDaylight:
                {
                    ProductNameId = AssemblyData.Product;
                    ProductVersion = AssemblyData.FileVersion;
                    break;
                }
        }
    }

    /// <summary>
    /// Load HeliosViewerSettings from file, or create default settings if none could be loaded
    /// Set missing help topic providers for Annual Daylight mode
    /// </summary>
    private static void LoadHeliosViewerSettings()
    {
        // Read Settings File
        var settingsReader = new ValrefenDataContractSerializer<HeliosViewerSettings>();
        // The path comes from the HeliosViewerSettingsPath argument and may be null. Whatever the
        // loader reports, a null DataObject leads to a fresh default instance below.
        var settingsLoadResult = settingsReader.LoadFile(HeliosViewerSettingsPath);
        HeliosViewerSettings = settingsLoadResult.DataObject;

        // Create Default
        if (HeliosViewerSettings is null)
        {
            HeliosViewerSettings = new HeliosViewerSettings();
        }

        // Set Helpers
        if (ProgramMode == Mode.AnnualDaylight)
        {
            // Help topic providers are filled in only in daylight mode, and only where the loaded
            // settings left them null, so values stored in the file are kept.
            var settings = HeliosViewerSettings;

            if (settings.ParentFormHelpTopicProvider is null)
            {
                settings.ParentFormHelpTopicProvider = new ValrefenHelpTopicProvider(FendavexHelpTopicUrls.Main);
            }

            if (settings.CalculationViewerHelpTopicProvider is null)
            {
                settings.CalculationViewerHelpTopicProvider = new ValrefenHelpTopicProvider(FendavexHelpTopicUrls.CalculationViewer);
            }

            if (settings.CalculationSettingsHelpTopicProvider is null)
            {
                settings.CalculationSettingsHelpTopicProvider = new ValrefenHelpTopicProvider(FendavexHelpTopicUrls.CalculationSettings);
            }

            if (settings.CalculationSummaryHelpTopicProvider is null)
            {
                settings.CalculationSummaryHelpTopicProvider = new ValrefenHelpTopicProvider(FendavexHelpTopicUrls.CalculationSummary);
            }

            if (settings.DaylightParametersHelpTopicProvider is null)
            {
                settings.DaylightParametersHelpTopicProvider = new ValrefenHelpTopicProvider(FendavexHelpTopicUrls.DaylightParameters);
            }

            if (settings.WeatherStationHelpTopicProvider is null)
            {
                settings.WeatherStationHelpTopicProvider = new ValrefenHelpTopicProvider(FendavexHelpTopicUrls.WeatherStation);
            }

            if (settings.WeatherSiteHelpTopicProvider is null)
            {
                settings.WeatherSiteHelpTopicProvider = new ValrefenHelpTopicProvider(FendavexHelpTopicUrls.WeatherSite);
            }

            if (settings.RaytraceViewerHelpTopicProvider is null)
            {
                settings.RaytraceViewerHelpTopicProvider = new ValrefenHelpTopicProvider(FendavexHelpTopicUrls.RaytraceViewer);
            }

            if (settings.RaytraceSettingsHelpTopicProvider is null)
            {
                settings.RaytraceSettingsHelpTopicProvider = new ValrefenHelpTopicProvider(FendavexHelpTopicUrls.RaytraceSettings);
            }
        }
    }

    private static void InitializeSettings()
    {
        // Uses a default FileSystemSettings instance; the file system identity comes from
        // CompanyNameId, ProductNameId and ProductVersion.
        var fileSystemSettings = new FileSystemSettings();

        // Load
        FileSystem = new ValrefenFileSystem(CompanyNameId, ProductNameId, ProductVersion, fileSystemSettings);
    }

    /// <summary>
    /// Create + Validate License File as Needed
    /// </summary>
    private static bool InitializeLicense()
    {
        // Create License from Settings if Needed
        License = HeliosViewerSettings.License;

        // Create License + Validate
        switch (ProgramMode)
        {
            // The four non-daylight modes go through ValidateLicense with the license taken from
            // settings, which may be null.
            case Mode.HiddenCalculation:
            case Mode.CalculationViewer:
            case Mode.LayoutAssistant:
            case Mode.CalculationExplorer:
                {
                    return ValidateLicense();
                }

            case Mode.AnnualDaylight:
                {
                    // This is null'ed out in the settings file, thus needs to be recreated
                    License = new License(LicensedProduct.AnnualDaylight, AssemblyData.FileVersion, RenewalMode.ProcessOrMachine, Process.GetCurrentProcess().ProcessName);
                    // Daylight mode always replaces the settings license with a new one tied to
                    // this process name, and returns true without checking it here. That license
                    // is released in Main's finally block.
                    return true;
                }

            default:
                {
                    // Values outside the enum return false, so Main skips Helios and the program
                    // but still runs its finally block.
                    return false;
                }
        }
    }

    /// <summary>
    /// Do any special license processing and return validity
    /// </summary>
    private static bool ValidateLicense()
    {
        // AGI32
        // Cannot check if IsActive, because we need to launch AGI32 instead to let them know their license is invalid...
        if (ParentProductNameId == "AGI32")
        {
            // When the parent product id equals this exact literal, a batch license is created and
            // accepted without checks. Any other id, including null, goes to the standard path.
            return ValidateAGI32License();
        }
        // Standard
        else
        {
            return ValidateStandardLicense();
        }
    }

    private static bool ValidateAGI32License()
    {
        // Replaces any license loaded from settings with one for ProductVersion, which on this
        // path is the parent product's version.
        License = new License(LicensedProduct.HeliosBatchCalc, ProductVersion, RenewalMode.ProcessOrMachine, Process.GetCurrentProcess().ProcessName);
        return true; // Every hidden call needs to perform its own license validation in AGI32
    }

    private static bool ValidateStandardLicense()
    {
        // A null license means it doesn't need and mode specific licensing at this time
        if (License is null)
        {
            return true;
        }

        // Load Existing API Key from Disk in any
        License.LoadExisting();

        // Attempt to Update / Renew License
        License.RenewSilently();

        // A valid license means everything is good
        if (License.IsActive)
        {
            // The existing key is loaded and a silent renewal attempted first, so IsActive
            // reflects the renewed state.
            return true;
        }

        // Otherwise, launch a mode specific licensing dialog for modes that do not share Helios License Dialog to get key + renew
        ShowInvalidLicenseMessage();
        // Returning false skips InitializeHelios, InitializeOpenGL and RunProgram in Main.
        return false;
    }

    /// <summary>
    /// Output delegate for Inactive License
    /// </summary>
    internal static void ShowInvalidLicenseMessage()
    {
        // Interpolates the raw enum name, such as CalculationViewer, rather than the spaced text
        // from ProgramModeName.
        var licenseInvalidLabel = new TaskDialogLabel("Invalid License", $"{ProgramMode} cannot be used without a valid license.");
        // A null license is shown as None instead of throwing.
        var licenseInfoLabel = new TaskDialogLabel("License Information", License is null ? "None" : License.ProductNameFullVersion);
        var taskDialog = new Valrefen.UI.TaskDialog("Invalid License", new TaskDialogItemBase[] { licenseInvalidLabel, licenseInfoLabel });
        taskDialog.Show();
    }

    /// <summary>
    /// Show the serialized license details
    /// </summary>
    private static void ShowLicenseInfo()
    {
        var serializer = new ValrefenDataContractSerializer<License>();
        // Serialises the license using the version of the assembly that defines License, then
        // shows the text in a dialog widened to 1024.
        var version = typeof(License).Assembly.GetName().Version;
        var value = serializer.Serialize(version, License, true);

        var licenseLabel = new TaskDialogLabel("License Info", value);
        var taskDialog = new Valrefen.UI.TaskDialog("License Info", licenseLabel)
        {
            MaximumWidth = 1024
        };
        taskDialog.Show();
    }

    /// <summary>
    /// Create Helios for Environment Loading
    /// </summary>
    private static void InitializeHelios()
    {
        // Load DLL
        if (string.IsNullOrEmpty(HeliosFilePath) && string.IsNullOrEmpty(HeliosVersion) && string.IsNullOrEmpty(HeliosDate))
        {
            // If any one of the three overrides is given, all three are passed, so the others may
            // arrive as null.
            Helios = new HeliosStandalone();
        }
        else
        {
            Helios = new HeliosStandalone(HeliosFilePath, HeliosVersion, HeliosDate);
        }

        // Finalize Environment before Exit
        Helios.AutoFinalize = AutoFinalize;

        // Database Path
        Helios.WeatherDatabaseFilePath = HeliosViewerSettings.WeatherDatabaseFilePath;
        Helios.SiteDatabaseFilePath = HeliosViewerSettings.SiteDatabaseFilePath;

        // Parent Product (If Known)
        Helios.ParentProductVersion = ParentProductVersion;

        // Advanced Save
        Helios.ResultsOutputFolder = ResultsOutputFolder;

        // Single Threaded Calc Points (disables internal multi threading for use with batch file launcher)
        if (SingleThreadedCalcPoints)
        {
            // Only ever switches multi-threading off; when the flag is false, the HeliosStandalone
            // default is left as it is.
            Helios.CalculateCalcPointsMultiThreaded = false;
        }
    }

    /// <summary>
    /// Select Legacy prior to SDK 5.1 Rendering Core DLL
    /// </summary>
    private static void InitializeOpenGL()
    {
        // Runs for every mode after a successful license check, including hidden calculation,
        // where PerformHiddenCalculation later disables OpenGL on Helios.
        CanvasOpenGL.LegacyOpenGL = true;
    }

    /// <summary>
    /// Initialize Program Mode
    /// </summary>
    private static void RunProgram()
    {
        // Each form is shown modally and disposed by its using block, so RunProgram returns only
        // after the user closes it; Main's finally block runs after that.
        switch (ProgramMode)
        {
            case Mode.HiddenCalculation:
                {
                    // Hidden mode shows no form; opening, calculating, saving and exiting all
                    // happen in PerformHiddenCalculation.
                    PerformHiddenCalculation();
                    break;
                }

            case Mode.CalculationViewer:
                {
                    using (var form = new HeliosViewerForm(Helios, CommandFilePath, HeliosViewerSettings, AutoCalc, AutoSave))
                    {
                        _ = form.ShowDialog();
                    }

                    break;
                }

            case Mode.LayoutAssistant:
                {
                    using (var form = new HeliosLayoutAssistantForm(Helios, CommandFilePath, HeliosViewerSettings, AutoCalc, AutoSave))
                    {
                        _ = form.ShowDialog();
                    }

                    break;
                }

            case Mode.AnnualDaylight:
                {
                    // Temporary file cleanup runs only in daylight mode, and before its form
                    // opens.
                    AutomaticFileSystemCleanup();

                    // The extension test is case-sensitive and compares against "." followed by
                    // ProductNameId.
                    var filePath = Path.GetExtension(CommandFilePath) == "." + ProductNameId ? CommandFilePath : null;
                    if (filePath.IsNullOrEmpty())
                    {
                        filePath = CommandFilePath;
                    }

                    using (var form = new AnnualDaylightForm(Helios, filePath, HeliosViewerSettings))
                    {
                        _ = form.ShowDialog();
                    }

                    break;
                }

            case Mode.CalculationExplorer:
                {
                    // CalculationExplorer does not use the Helios instance created earlier; it
                    // works from the batch dictionary and the settings path.
                    using (var form = new HeliosCalculationManager(BatchCalculationGroups, HeliosViewerSettings, HeliosViewerSettingsPath))
                    {
                        _ = form.ShowDialog();
                    }

                    break;
                }
        }
    }

    /// <summary>
    /// Iterate files in Helios enviornment (renamed from GUID) and copy them to output folder, if any
    /// </summary>
    private static bool CopyOutputFiles()
    {
        try
        {
            // Only top-level files of the environment folder are considered. If Helios was never
            // created, this access throws, is logged and false is returned, which also prevents
            // cleanup in Main.
            foreach (string filePath in Directory.GetFiles(Helios.EnvironmentFolderPath))
            {
                // Destination Folder
                if (!Directory.Exists(ResultsOutputFolder))
                {
                    // The destination is created lazily inside the loop, so an empty environment
                    // folder creates no output folder.
                    _ = Directory.CreateDirectory(ResultsOutputFolder);
                }

                // Results File
                var fileName = Path.GetFileName(filePath) ?? "";
                if (fileName == "CalcPointsDefinitions.pts" || fileName == "CalcPointsSeries.pts" || fileName == "CalcPointsResults.pts" || fileName == "DisplayInfo.settings") // Results cannot remain in single batch provide for headless calcs otherwise
                {
                    // File.Copy without overwrite throws when the destination already holds a file
                    // of that name. Files copied before that point remain, and the method returns
                    // false.
                    File.Copy(filePath, Path.Combine(ResultsOutputFolder, Path.GetFileName(filePath)));
                }
                // Display File
                else if (Path.GetExtension(filePath).ToLowerInvariant() == ".rsf")
                {
                    // Any .rsf file is copied, and the extension is matched case-insensitively, so
                    // RESULT.RSF qualifies too.
                    File.Copy(filePath, Path.Combine(ResultsOutputFolder, Path.GetFileName(filePath)));
                }
            }

            return true;
        }
        catch (Exception ex)
        {
            ex.Log("Could not copy output files.");
            return false;
        }
    }

    /// <summary>
    /// Iterate files in Helios Enviornment (renamed from GUID) and delete them, if possible
    /// </summary>
    private static bool DeleteEnviornmentFiles()
    {
        try
        {
            // Stops at the first file that cannot be deleted, leaving the remaining files in place
            // and returning false.
            foreach (string filePath in Directory.GetFiles(Helios.EnvironmentFolderPath))
            {
                File.Delete(filePath);
            }

            return true;
        }
        catch (Exception ex)
        {
            return false;
        }
    }

    /// <summary>
    /// Delete Helios Enviornment (renamed from GUID) folder, if possible
    /// </summary>
    private static bool DeleteEnviornmentFolder()
    {
        try
        {
            // Without the recursive flag, this succeeds only on an empty folder, which is why Main
            // deletes the files first.
            Directory.Delete(Helios.EnvironmentFolderPath);

            return true;
        }
        catch (Exception ex)
        {
            return false;
        }
    }

    /// <summary>
    /// Open the environment, then calculate, save and exit without user interface, as desired based on arguments
    /// </summary>
    private static void PerformHiddenCalculation()
    {
        try
        {
            if (Helios is not null)
            {
                // No OpenGL
                Helios.EnableOpenGL = false;

                // Finalize Environment before Exiting -check
                Helios.AutoFinalize = AutoFinalize;

                // Open or Load
                if (Helios.OpenOrLoadEnvironment(CommandFilePath, true))
                {
                    // Calculate
                    if (AutoCalc)
                    {
                        // Calculating, saving and exiting all sit inside the AutoCalc branch, so
                        // with AutoCalc false the environment is only opened. A failed open
                        // likewise leads to no further work.
                        if (ProgressCommunicationEnabled)
                        {
                            PerformHiddenCalculationWithCommunication();
                        }
                        else
                        {
                            PerformHiddenCalculationStandard();
                        }

                        // Save
                        if (AutoSave)
                        {
                            // Saves next to the command file with its extension swapped, so
                            // C:\Jobs\Room.wld becomes C:\Jobs\Room.rsf.
                            Helios.SaveEnvironment(Path.ChangeExtension(CommandFilePath, ".rsf"));
                        }

                        // Cleanly Exit
                        if (AutoExit)
                        {
                            // Application.Exit asks running message loops to close, then control
                            // returns here and on to Main, whose finally block still copies output
                            // and cleans up.
                            Application.Exit();
                        }
                    }
                }
            }
        }
        catch (Exception e)
        {
            e.Log("Error occured while calculating in hidden mode.");
            Application.Exit(); // Force exit on error to be safe
        }
    }

    private static void PerformHiddenCalculationWithCommunication()
    {
        // Declared outside the try so the finally block can still wait on it when the calculation
        // fails after the wrapper was built.
        HeliosStandaloneProgressWrapper wrapper = null;
        try
        {
            var sender = new CalculationProgressSender(ProgressCommunicationUrl, ProgressInstanceId);
            // Wait() blocks this STA thread until the asynchronous calculation finishes. Its
            // exceptions arrive wrapped in an AggregateException, which the catch below handles by
            // running the standard calculation.
            wrapper = new HeliosStandaloneProgressWrapper(Helios, sender);

            // Perform calculation with progress reporting
            wrapper.CalculateWithProgressAsync().Wait();

            // Wait for completion request with timeout
            wrapper.WaitForCompletionRequest(5000);
        }
        catch (Exception)
        {
            // Fall back to standard calculation
            PerformHiddenCalculationStandard();
        }
        finally
        {
            // Also reached after the fallback, so a wrapper that was created always gets this wait
            // with the value 5000. If the sender or wrapper constructor threw, wrapper is null and
            // the wait is skipped; exceptions from the fallback propagate to
            // PerformHiddenCalculation.
            wrapper?.WaitForCompletionRequest(5000);
        }
    }

    private static void PerformHiddenCalculationStandard()
    {
        // Standard calculation
        Helios.Calculate();

        // Polls with no timeout, pumping Windows messages through DoEvents so the thread keeps
        // servicing its queue; it returns only once the progress state reads Complete.
        while (Helios.Calculation.ProgressState != CalculationProgressState.Complete)
        {
            Application.DoEvents();
        }
    }

    /// <summary>
    /// Application Launching Cleanup
    /// </summary>
    private static void AutomaticFileSystemCleanup()
    {
        try
        {
            // Targets the user-local temporary folder of the FileSystem built in
            // InitializeSettings, with a 30-day span. Failures are logged and the daylight form
            // still opens.
            var fileSystemCleanup = new ValrefenCleanUpFiles(FileSystem.UserLocalTemporaryFolder.FullName, true, ValrefenCleanUpFiles.CleanUpFilesMode.Automatic, TimeSpan.FromDays(30d));
            fileSystemCleanup.PerformCleanup();
        }
        catch (Exception ex)
        {
            ex.Log("Failed to initialize file system cleanup.");
        }
    }

    /// <summary>
    /// Parameters used when launching HeliosViewer instances
    /// </summary>
    public struct HeliosViewerLaunchArguments
    {
        /// <summary>
        /// Sent as the positional first argument of the child process, and checked to exist before
        /// launch.
        /// </summary>
        public string EnvironmentFilePath;

        /// <summary>
        /// Written as the enum name, such as HiddenCalculation, which the child parses back into
        /// ProgramMode.
        /// </summary>
        public Mode ProgramMode;

        public bool AutoCalc;

        public bool AutoSave;

        public bool AutoExit;

        public bool AutoFinalize;

        public bool AutoCleanUp;

        /// <summary>
        /// When empty, the child receives the launching process's own HeliosViewerSettingsPath
        /// instead.
        /// </summary>
        public string HeliosViewerSettingsPath;

        public string HeliosFilePath;

        public string HeliosVersion;

        public string HeliosDate;

        public string ParentProductName;

        /// <summary>
        /// Sent as text; the child builds a Version from it, so it must be a parsable version
        /// string.
        /// </summary>
        public string ParentProductVersion;

        public string CurrentCulture;

        public string ResultsOutputFolder;

        public bool SingleThreadedCalcPoints;

        public bool ProgressCommunicationEnabled { get; set; }

        public string ProgressCommunicationUrl { get; set; }

        public string ProgressInstanceId { get; set; }

        /// <summary>
        /// Forwarded only when non-empty. The child validates the file and requires it in
        /// CalculationExplorer mode.
        /// </summary>
        public string EnvironmentFilePathsJsonFile;

        /// <summary>
        /// Create default launch arguments for hidden calculation
        /// </summary>
        public static HeliosViewerLaunchArguments CreateForHiddenCalculation(
            string environmentFilePath,
            bool autoCalc = true,
            bool autoSave = true,
            bool autoExit = true,
            bool autoFinalize = true,
            bool progressCommunicationEnabled = false,
            string progressCommunicationUrl = "http://localhost:9877",
            string progressInstanceId = null)
        {
            return new HeliosViewerLaunchArguments
            {
                EnvironmentFilePath = environmentFilePath,
                ProgramMode = Mode.HiddenCalculation,
                ParentProductName = "Northwind Lumen",
                ParentProductVersion = "0.0.0.0",
                CurrentCulture = "en-US",
                AutoCalc = autoCalc,
                AutoSave = autoSave,
                AutoExit = autoExit,
                AutoFinalize = autoFinalize,
                AutoCleanUp = false,
                SingleThreadedCalcPoints = true,
                ProgressCommunicationEnabled = progressCommunicationEnabled,
                ProgressCommunicationUrl = progressCommunicationUrl,
                ProgressInstanceId = progressInstanceId ?? Guid.NewGuid().ToString()
            };
        }
    }

    /// <summary>
    /// Starts this executable again with arguments in exactly the shape HandleCommandLineArguments
    /// parses, and on success reports the new process id through processId. Each failure shows a
    /// message box and returns false.
    /// </summary>
    public static bool LaunchHeliosViewerInstance(HeliosViewerLaunchArguments arguments, ref int processId)
    {
        try
        {
            // Looked up in the same folder as AssemblyData.Location, not the working directory.
            var HeliosViewerExePath = Path.Combine(Path.GetDirectoryName(AssemblyData.Location), "Valrefen.HeliosViewer.exe");

            // Verify executable exists
            if (!File.Exists(HeliosViewerExePath))
            {
                _ = MessageBox.Show($"HeliosViewer executable not found at: {HeliosViewerExePath}",
                    "File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }

            // Verify environment file exists
            if (!File.Exists(arguments.EnvironmentFilePath))
            {
                _ = MessageBox.Show($"Environment file not found: {arguments.EnvironmentFilePath}",
                    "File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }

            var startInfo = new ProcessStartInfo();

            // Build command line arguments
            var commandLineArgs = new List<string>();

            // First argument is always the environment file path
            commandLineArgs.Add(arguments.EnvironmentFilePath);

            // Add HeliosViewerSettings path if specified
            if (!string.IsNullOrEmpty(arguments.HeliosViewerSettingsPath))
            {
                // The child keeps the first occurrence of a name, so this caller-supplied path
                // wins over the launcher's own path added further down. With neither set, the
                // later argument is "HeliosViewerSettingsPath=" with an empty value.
                commandLineArgs.Add($"HeliosViewerSettingsPath={arguments.HeliosViewerSettingsPath}");
            }

            // Add ProgramMode
            commandLineArgs.Add($"ProgramMode={arguments.ProgramMode}");

            // Add Parent Product information
            commandLineArgs.Add($"ParentProductName={arguments.ParentProductName}");
            commandLineArgs.Add($"ParentProductVersion={arguments.ParentProductVersion}");

            // Add CurrentCulture
            commandLineArgs.Add($"CurrentCulture={arguments.CurrentCulture}");

            // Add automation flags
            commandLineArgs.Add($"AutoCalc={arguments.AutoCalc}");
            // Booleans interpolate as True or False, which Conversions.ToBoolean in the child
            // reads back.
            commandLineArgs.Add($"AutoSave={arguments.AutoSave}");
            commandLineArgs.Add($"AutoExit={arguments.AutoExit}");
            commandLineArgs.Add($"AutoFinalize={arguments.AutoFinalize}");
            commandLineArgs.Add($"AutoCleanUp={arguments.AutoCleanUp}");

            // Add HeliosViewerSettings path if available
            commandLineArgs.Add($"HeliosViewerSettingsPath={HeliosViewerSettingsPath}");

            // Add optional version parameters if specified
            if (!string.IsNullOrEmpty(arguments.HeliosFilePath))
            {
                commandLineArgs.Add($"HeliosFilePath={arguments.HeliosFilePath}");
            }

            if (!string.IsNullOrEmpty(arguments.HeliosVersion))
            {
                commandLineArgs.Add($"HeliosVersion={arguments.HeliosVersion}");
            }

            if (!string.IsNullOrEmpty(arguments.HeliosDate))
            {
                commandLineArgs.Add($"HeliosDate={arguments.HeliosDate}");
            }

            // Add output folder if specified
            if (!string.IsNullOrEmpty(arguments.ResultsOutputFolder))
            {
                commandLineArgs.Add($"ResultsOutputFolder={arguments.ResultsOutputFolder}");
            }

            // Add SingleThreadedCalcPoints flag
            commandLineArgs.Add($"SingleThreadedCalcPoints={arguments.SingleThreadedCalcPoints}");


            // Add EnvironmentFilePathsJsonFile if specified
            if (!string.IsNullOrEmpty(arguments.EnvironmentFilePathsJsonFile))
            {
                commandLineArgs.Add($"EnvironmentFilePathsJsonFile={arguments.EnvironmentFilePathsJsonFile}");
            }

            // Progress Communication
            commandLineArgs.Add($"ProgressCommunicationEnabled={arguments.ProgressCommunicationEnabled}");
            // Always sent, even when communication is disabled; a null URL or id is sent as an
            // empty value after the '='.
            commandLineArgs.Add($"ProgressCommunicationUrl={arguments.ProgressCommunicationUrl}");
            commandLineArgs.Add($"ProgressInstanceId={arguments.ProgressInstanceId}");


            // Configure process
            startInfo.FileName = HeliosViewerExePath;
            // Each argument is wrapped in double quotes and joined by spaces, for example
            // "AutoCalc=True" "AutoSave=True", so paths with spaces stay in one argument. The
            // runtime strips the quotes before the child reads them.
            startInfo.Arguments = string.Join(" ", commandLineArgs.Select(commandLineArg => $"\"{commandLineArg}\""));
            startInfo.UseShellExecute = true;
            startInfo.WorkingDirectory = Path.GetDirectoryName(HeliosViewerExePath);

            // Launch process
            var process = new Process();
            process.StartInfo = startInfo;
            process.Start();

            // Store process ID for deferred registration
            processId = process.Id;

            return true;
        }
        catch (Exception ex)
        {
            ex.Log("Could not launch new HeliosViewer instance");
            _ = MessageBox.Show($"Could not launch new HeliosViewer instance: {ex.Message}",
                "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            return false;
        }
    }

    /// <summary>
    /// Convenience overload that discards the process id.
    /// </summary>
    public static bool LaunchHeliosViewerInstance(HeliosViewerLaunchArguments arguments)
    {
        var processId = 0;
        return LaunchHeliosViewerInstance(arguments, ref processId);
    }

    #endregion Initialize

    #region "Global Enumerations"

    /// <summary>
    /// Members travel on the command line by name, so renaming one changes the text
    /// LaunchHeliosViewerInstance writes and HandleCommandLineArguments expects. The zero value,
    /// CalculationViewer, is also the default of an unassigned ProgramMode field.
    /// </summary>
    public enum Mode
    {
        HiddenCalculation = -1,

        CalculationViewer = 0, // Shared by AGI32 + Fendavex

        LayoutAssistant = 1, // AGI32 only

        AnnualDaylight = 2, // Fendavex only

        CalculationExplorer = 3
    }

    #endregion "Global Enumerations"

    /// <summary>
    /// These initial values are used until InitializeProductAndVersion runs, and are kept for modes
    /// it does not handle.
    /// </summary>
    internal static string ProductNameId { get; set; } = "Northwind Lumen";
    internal static Version ProductVersion { get; set; } = AssemblyData.FileVersion;
}
