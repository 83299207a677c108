/*
 * Runs one engine session from opening an environment to a saved solution, using the engine
 * wrapper for all rendering work. OpenOrLoadEnvironment sets the paths, loads settings from the
 * environment's folder and either opens a new renderer or restores a solved .rsf. Calculate then
 * starts radiosity and returns at once. A single-shot progress timer polls the engine, raises step
 * and progress events and re-arms itself until radiosity ends, when CompleteCalculation runs
 * annual daylight meters and calc points, optionally saves, and raises completion. Calculate does
 * nothing until an open has succeeded, and a new open or close resets the calc points.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Timers;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Graphics.OpenGL;
using Valrefen.WeatherData;

namespace Valrefen.Helios;

/// <summary>
/// The engine session: it loads the renderer, opens a new environment or restores a solved one,
/// runs radiosity on the engine's threads while a timer polls its progress, then calculates the
/// calc points and annual daylight meters, and saves the solution.
/// </summary>
public partial class HeliosStandalone
{
    /// <summary>
    /// These names are joined to EnvironmentFolderPath, so every environment in one folder reads
    /// and writes the same settings and calc-point files.
    /// </summary>
    public const string CalculationSettingsFileName = "CalculationSettings.settings";
    public const string CalcPointsDefinitionsFileName = "CalcPointsDefinitions.pts";
    public const string CalcPointsSeriesFileName = "CalcPointsSeries.pts";
    public const string CalcPointsResultsFileName = "CalcPointsResults.pts";
    public const string CalculationSummaryFileName = "CalculationSummary.settings";
    public const string ResultsSummaryFileName = "ResultsSummary.txt";
    /// <summary>
    /// How the calculation summary file is written.
    /// </summary>
    public Mode CalculationSummarySerializationMode { get; set; } = Mode.DataContractSerializerXml;

    public HeliosStandalone()
        : this(null, null, null)
    {
    }

    public HeliosStandalone(string heliosFilePath, string heliosVersion, string heliosDate)
    {
        // The engine libraries load before the settings and timer are made; HeliosVersion and
        // HeliosFilePath read their values back from the wrapper.
        Helios.HeliosWrapper.LoadLibraries(heliosFilePath, heliosVersion, heliosDate);
        CalculationSettings = new HeliosCalculationSettings();
        // AutoReset is off, so the timer fires once per Start and each Elapsed handler re-arms it,
        // which keeps a slow poll from overlapping the next. Assigning through the property
        // attaches ProgressUpdateTimer_Elapsed.
        ProgressUpdateTimer = new System.Timers.Timer { AutoReset = false };
    }

    #region Events

    public event EnvironmentOpeningEventHandler EnvironmentOpening;
    public event EnvironmentLoadingEventHandler EnvironmentLoading;
    public event EnvironmentOpenedEventHandler EnvironmentOpened;
    public event EnvironmentLoadedEventHandler EnvironmentLoaded;
    public event EnvironmentClosedEventHandler EnvironmentClosed;
    public event WeatherDatabaseUnavailableEventHandler WeatherDatabaseUnavailable;
    public event CalculationParametersInitializedEventHandler CalculationParametersInitialized;
    public event UpdateDisplayViewerEventHandler UpdateDisplayViewer;
    public event RaytraceDisplayEventHandler RaytraceDisplay;
    public event RaytraceStartingEventHandler RaytraceStarting;
    public event RaytraceProgressEventHandler RaytraceProgress;
    public event RaytraceCompleteEventHandler RaytraceComplete;
    public event RaytraceCanceledEventHandler RaytraceCanceled;
    public event AnnualDaylightResultsCalculatingEventHandler AnnualDaylightResultsCalculating;
    public event AnnualDaylightResultsCalculatedEventHandler AnnualDaylightResultsCalculated;
    public event AnnualDaylightMetersCreatingEventHandler AnnualDaylightMetersCreating;
    public event DaylightingSunBelowHorizonEventHandler DaylightingSunBelowHorizon;
    public event CalculationStartingEventHandler CalculationStarting;
    public event CalcPointsLoadedEventHandler CalcPointsLoaded;
    public event CalcPointsSavedEventHandler CalcPointsSaved;
    public event CalcPointsCalculatedEventHandler CalcPointsCalculated;
    public event CalculationStepEventHandler CalculationStep;
    public event CalculationProgressEventHandler CalculationProgress;
    public event CalculationCompleteEventHandler CalculationComplete;
    public event CalculationCanceledEventHandler CalculationCanceled;

    #endregion

    #region State

    public HeliosCalculationSettings CalculationSettings { get; set; }
    /// <summary>
    /// Each open and each Calculate replaces this object, so listeners must reread the property
    /// rather than keep an old reference.
    /// </summary>
    public CalculationParameters Calculation { get; private set; } = new CalculationParameters();
    public EnvironmentStatistics EnvironmentStatistics { get; private set; } = new EnvironmentStatistics();

    /// <summary>
    /// These read through CalculationSettings on every access, so they follow a settings object
    /// swapped in by LoadCalculationSettings.
    /// </summary>
    public EnvironmentParameters Environment => CalculationSettings.Environment;
    public RadiosityParameters Radiosity => CalculationSettings.Radiosity;
    public DaylightParameters Daylighting => CalculationSettings.Daylighting;
    public RaytraceParameters Raytracing => CalculationSettings.Raytrace;
    public string CalculationId => CalculationSettings.CalculationId;
    public string CalcPointsLayerId => CalculationSettings.CalcPointsLayerId;
    public bool HorticultureEnviornment => CalculationSettings.HorticultureEnviornment;
    public bool DirectOnlyEnviornment => CalculationSettings.DirectOnlyEnviornment;

    public string EnvironmentFilePath { get; private set; }
    public string EnvironmentFolderPath { get; private set; }
    public string EnvironmentName { get; private set; }
    public bool EnvironmentInitialized { get; private set; }

    public string HeliosVersion => Helios.HeliosWrapper.Version;
    public string HeliosFilePath => Helios.HeliosWrapper.HeliosFilePath;
    /// <summary>
    /// Opens environments with the engine's debug log, written beside the environment.
    /// </summary>
    public bool DebugMode { get; set; }
    /// <summary>
    /// The task written beside the environment (its .task file); null when there is none.
    /// </summary>
    public CalculationTask Task { get; private set; }
    /// <summary>
    /// The engine is asked on every read; the answer is not cached.
    /// </summary>
    public bool AnnualDaylightCapable => Helios.HeliosWrapper.AnnualDaylightCapable();

    /// <summary>
    /// Draws through OpenGL; off for batch and hidden calculations.
    /// </summary>
    public bool EnableOpenGL { get; set; } = true;
    /// <summary>
    /// Saves the solution when the calculation completes.
    /// </summary>
    public bool AutoFinalize { get; set; }
    public bool CalculateCalcPointsMultiThreaded { get; set; } = true;
    public double ExitanceMeterOffsetDistance { get; set; } = 0.01;
    public string ResultsOutputFolder { get; set; }
    public string WeatherDatabaseFilePath { get; set; }
    public string SiteDatabaseFilePath { get; set; }
    public Version ParentProductVersion { get; set; }
    /// <summary>
    /// Calculate assigns this to the progress timer's SynchronizingObject, so Elapsed and the
    /// events it raises run on that object's thread. When it is null, they run on thread-pool
    /// threads.
    /// </summary>
    public ISynchronizeInvoke ThreadSyncronizingObject { get; set; }

    public DefinitionGroup CalcPointsDefinitions { get; set; }
    public SeriesGroup CalcPointsSeries { get; set; }
    public ResultGroup CalcPointsResults { get; set; }
    public List<Metric> CalcPointsResultsMetrics { get; private set; }
    public string CalcPointsResultsFileNameOverride { get; set; }
    private Renderer CalcPointsRenderer;
    /// <summary>
    /// A set, so registering the same display twice through AddDisplay or DisplayEnvironment keeps
    /// one entry.
    /// </summary>
    private readonly HashSet<DisplayParameters> Displays = new HashSet<DisplayParameters>();

    public DefinitionGroup AnnualDaylightCalcPointsDefinitions { get; set; }
    public SeriesGroup AnnualDaylightCalcPointsSeries { get; set; }
    public AnnualDaylightResultsData AnnualDaylightElementMeterResults { get; private set; }
    public AnnualDaylightResultsData AnnualDaylightVirtualMeterResults { get; private set; }
    public DaylightSample AnnualDaylightSample { get; private set; }
    public bool AnnualDaylightVirtualMeterAutoCalc { get; set; }
    public bool AnnualDaylightMetersCalculating { get; private set; }
    private int AnnualDaylightWeatherStationId;
    private List<Valrefen.WeatherData.WeatherData> AnnualWeatherData = new List<Valrefen.WeatherData.WeatherData>();
    private Dictionary<DaylightSample, int> AnnualWeatherDataIndexLookup = new Dictionary<DaylightSample, int>();

    private WeatherDatabase _WeatherDb;
    /// <summary>
    /// Created on first read from the two database paths as they stand at that moment.
    /// </summary>
    private WeatherDatabase WeatherDb => _WeatherDb ??= new WeatherDatabase(SiteDatabaseFilePath, WeatherDatabaseFilePath);

    private Stopwatch CalculationTimer = new Stopwatch();
    private int _CalcValuesCalculated_tempCount;
    /// <summary>
    /// The highest radiosity step count seen so far. A poll raises CalculationStep only when the
    /// engine's count passes it, so several steps between two polls give one event.
    /// </summary>
    private int LastRadiosityStepCount;
    /// <summary>
    /// Set by NextCalculationStep and cleared by the first poll that sees a new step, which then
    /// suspends the engine again.
    /// </summary>
    private bool CalculationStepRequested;

    private Stopwatch RaytraceTimer;
    private int RaytraceScanLinesCount;
    private int RaytraceScanLinesProcessed;
    private int RaytraceLastScanLineProcessed;
    private int RaytraceRaysProcessed;
    private bool RaytraceCancel;
    private RaytraceResult RaytraceResult;

    // The timers join their handlers when they are set, as each raytrace makes new ones.
    private System.Timers.Timer _ProgressUpdateTimer;
    private System.Timers.Timer ProgressUpdateTimer
    {
        get => _ProgressUpdateTimer;
        set
        {
            // Detaching from the old timer keeps it from calling the handler if it fires after
            // being replaced.
            if (_ProgressUpdateTimer != null) _ProgressUpdateTimer.Elapsed -= ProgressUpdateTimer_Elapsed;
            _ProgressUpdateTimer = value;
            if (value != null) value.Elapsed += ProgressUpdateTimer_Elapsed;
        }
    }

    private System.Timers.Timer _RaytraceProgressUpdateTimer;
    private System.Timers.Timer RaytraceProgressUpdateTimer
    {
        get => _RaytraceProgressUpdateTimer;
        set
        {
            if (_RaytraceProgressUpdateTimer != null) _RaytraceProgressUpdateTimer.Elapsed -= RaytraceUpdateTimer_Elapsed;
            _RaytraceProgressUpdateTimer = value;
            if (value != null) value.Elapsed += RaytraceUpdateTimer_Elapsed;
        }
    }

    private System.Timers.Timer _RaytraceDisplayUpdateTimer;
    private System.Timers.Timer RaytraceDisplayUpdateTimer
    {
        get => _RaytraceDisplayUpdateTimer;
        set
        {
            if (_RaytraceDisplayUpdateTimer != null) _RaytraceDisplayUpdateTimer.Elapsed -= RaytraceDisplayUpdateTimer_Elapsed;
            _RaytraceDisplayUpdateTimer = value;
            if (value != null) value.Elapsed += RaytraceDisplayUpdateTimer_Elapsed;
        }
    }

    #endregion

    #region Environment

    /// <summary>
    /// Opens a new environment (.env, or the .env beside a .wld) for calculation, or restores a
    /// solved one (.rsf), upgrading an old solution first. With loadCalcPoints the calc points
    /// saved beside it are loaded, with their results when the environment is solved.
    /// </summary>
    public bool OpenOrLoadEnvironment(string filepath, bool loadCalcPoints)
    {
        if (EnvironmentInitialized)
            CloseEnvironment();

        // A .wld path becomes the .env of the same name before the existence check, so that .env
        // must exist.
        if (string.Equals(Path.GetExtension(filepath), ".wld", StringComparison.OrdinalIgnoreCase))
            filepath = Path.ChangeExtension(filepath, ".env");
        if (!File.Exists(filepath))
        {
            $"HeliosStandalone.OpenOrLoadEnvironment: '{filepath}' does not exist".Log();
            return false;
        }

        EnvironmentFilePath = filepath;
        // The folder comes from the full path, so a relative file path still gives an absolute
        // folder; Room.rsf gives the name Room.
        EnvironmentFolderPath = Path.GetDirectoryName(Path.GetFullPath(filepath));
        EnvironmentName = Path.GetFileNameWithoutExtension(filepath);
        Calculation = new CalculationParameters();
        EnvironmentStatistics = new EnvironmentStatistics();
        // Settings come from the folder just set. If the settings file is missing or loads as
        // null, the previous environment's settings stay in use.
        LoadCalculationSettings();
        if (string.IsNullOrEmpty(Environment.Name))
            Environment.Name = EnvironmentName;

        // Only the .rsf extension marks a solved environment; any other existing file is opened as
        // new.
        bool solved = string.Equals(Path.GetExtension(filepath), ".rsf", StringComparison.OrdinalIgnoreCase);
        if (solved)
        {
            EnvironmentLoading?.Invoke();
            Calculation.ProgressState = CalculationProgressState.EnvironmentUpgrading;
            // A nonzero upgrade result is only logged, and the restore still goes ahead.
            var upgrade = Helios.HeliosWrapper.UpdateEnvironment(filepath);
            if (upgrade != 0)
                $"HeliosStandalone.OpenOrLoadEnvironment: the environment was not upgraded ({upgrade})".Log();
            Calculation.ProgressState = CalculationProgressState.EnvironmentLoading;
            bool annualDaylight = false;
            // The restore reports through the ref flag whether the solution holds annual daylight,
            // which decides whether the weather data is fetched. On failure, the paths and
            // settings are already set but EnvironmentInitialized stays false.
            if (!Helios.HeliosWrapper.RestoreEnvironment(filepath, ref annualDaylight))
                return false;
            // The summary loads first, and then both states are forced to Complete; the Get calls
            // read the engine's values back into the parameters.
            LoadCalculationSummary();
            Calculation.ProgressState = CalculationProgressState.Complete;
            Calculation.ControlState = CalculationControlState.Complete;
            GetRadiosityParameters();
            GetDaylightParameters();
            if (annualDaylight)
                GetAnnualDaylightWeatherData();
        }
        else
        {
            EnvironmentOpening?.Invoke();
            Calculation.ProgressState = CalculationProgressState.EnvironmentLoading;
            // In DebugMode the engine log is the environment path with a .log extension.
            if (!(DebugMode ? Helios.HeliosWrapper.OpenRenderer(filepath, Path.ChangeExtension(filepath, ".log")) : Helios.HeliosWrapper.OpenRenderer(filepath)))
                return false;
            // A new environment takes the stored radiosity settings; restored ones keep the values
            // the engine read back above.
            SetRadiosityParameters();
            Calculation.ProgressState = CalculationProgressState.NotStarted;
        }

        EnvironmentInitialized = true;
        var taskFilePath = Path.ChangeExtension(filepath, ".task");
        // The task is null when no .task file exists or its loader returns nothing.
        Task = File.Exists(taskFilePath) ? new ValrefenDataContractSerializer<CalculationTask>().LoadFile(taskFilePath)?.DataObject : null;
        GetEnvironmentParameters();
        // Daylight parameters are pushed to the engine only for a new environment, after the
        // environment parameters have been read.
        if (!solved)
            SetDaylightParameters();

        // Both the definitions and series files are required. Results are loaded only for a solved
        // environment whose results file exists, and the progress state is put back because
        // LoadCalcPoints can change it.
        if (loadCalcPoints && File.Exists(Path.Combine(EnvironmentFolderPath, CalcPointsDefinitionsFileName)) && File.Exists(Path.Combine(EnvironmentFolderPath, CalcPointsSeriesFileName)))
        {
            var state = Calculation.ProgressState;
            LoadCalcPoints(solved && File.Exists(Path.Combine(EnvironmentFolderPath, CalcPointsResultsFileName)));
            Calculation.ProgressState = state;
        }

        // Exactly one of Loaded or Opened is raised, and it always comes before
        // CalculationParametersInitialized.
        if (solved)
            EnvironmentLoaded?.Invoke();
        else
            EnvironmentOpened?.Invoke();
        CalculationParametersInitialized?.Invoke();
        return true;
    }

    public void CloseEnvironment()
    {
        // Stopping the timer first prevents further polls of an engine that is about to close.
        ProgressUpdateTimer?.Stop();
        if (EnvironmentInitialized)
            Helios.HeliosWrapper.CloseRenderer();
        // Calc points and annual results are dropped, but the paths, settings, Task and
        // Calculation remain until the next open.
        EnvironmentInitialized = false;
        CalcPointsDefinitions = null;
        CalcPointsSeries = null;
        CalcPointsResults = null;
        CalcPointsResultsMetrics = null;
        AnnualDaylightElementMeterResults = null;
        AnnualDaylightVirtualMeterResults = null;
        AnnualDaylightWeatherStationId = 0;
        EnvironmentClosed?.Invoke();
    }

    /// <summary>
    /// Saves the solution as the environment's .rsf.
    /// </summary>
    public bool SaveEnvironment() => SaveEnvironment(Path.ChangeExtension(EnvironmentFilePath, ".rsf"));

    /// <summary>
    /// Saves the solution with its calculation summary and calc-point results beside it.
    /// </summary>
    public bool SaveEnvironment(string filepath)
    {
        // The summary and calc points are written only if the engine's save succeeds; the result
        // reflects only that save.
        if (!Helios.HeliosWrapper.SaveEnvironment(filepath))
            return false;
        SaveCalculationSummary();
        if (CalcPointsResults != null)
        {
            // SaveCalcPoints can change the progress state, so it is restored afterwards.
            var state = Calculation.ProgressState;
            SaveCalcPoints();
            Calculation.ProgressState = state;
        }
        return true;
    }

    /// <summary>
    /// Registers a display, so contour styles and redraws reach it.
    /// </summary>
    public void AddDisplay(DisplayParameters display) => Displays.Add(display);

    /// <summary>
    /// The display is registered first so that later redraws and contour resets reach it.
    /// </summary>
    public void DisplayEnvironment(DisplayParameters display)
    {
        Displays.Add(display);
        DisplayEnvironmentInternal(display);
    }

    /// <summary>
    /// Asks the viewers to redraw every display, after the engine's solution changed.
    /// </summary>
    private void UpdateDisplayViewers()
    {
        // Iterating a copy keeps a handler that registers a display from changing the set while it
        // is being enumerated, which would throw.
        foreach (var display in Displays.ToList())
            UpdateDisplayViewer?.Invoke(display);
    }

    /// <summary>
    /// Drops the contour styles of the displays drawn, so the next drawing makes them anew from
    /// its results.
    /// </summary>
    public void ClearContourStyles()
    {
        foreach (var display in Displays)
            display.ContourStyles = new ContourStyles();
    }

    public void LoadCalculationSettings()
    {
        // Before any open, the folder is null, so the file name alone is used and resolves against
        // the current directory.
        var path = Path.Combine(EnvironmentFolderPath ?? "", CalculationSettingsFileName);
        if (!File.Exists(path))
            return;
        var settings = new ValrefenDataContractSerializer<HeliosCalculationSettings>().LoadFile(path)?.DataObject;
        if (settings != null)
            CalculationSettings = settings;
    }

    public void SaveCalculationSettings()
    {
        // The settings are saved with the assembly version; this needs EnvironmentFolderPath to be
        // set.
        new ValrefenDataContractSerializer<HeliosCalculationSettings>().SaveFile(AssemblyData.AssemblyVersion, CalculationSettings, Path.Combine(EnvironmentFolderPath, CalculationSettingsFileName));
    }

    /// <summary>
    /// Marks the solution as out of date after its settings changed.
    /// </summary>
    public void InvalidateCalculation()
    {
        // Only the states and calc-point results are reset; the engine's solution and the annual
        // daylight results stay.
        Calculation.ProgressState = CalculationProgressState.NotStarted;
        Calculation.ControlState = CalculationControlState.None;
        CalcPointsResults = null;
        CalcPointsResultsMetrics = null;
    }

    public void WriteCalculationTaskUpdateFile()
    {
        // When no task was loaded, a new one is built; its output folder falls back to the
        // environment folder.
        var task = Task ?? new CalculationTask(CalculationId, CalcPointsLayerId, ParentProductVersion?.ToString(), EnvironmentFilePath, ResultsOutputFolder ?? EnvironmentFolderPath);
        task.Calculation = Calculation;
        // A task not run yet (a new one, or the add-in's beside the environment) ends with this calculation.
        if (task.Status == CalculationTaskStatus.None)
        {
            // End is passed true only when the control state is Complete, so a canceled or
            // unfinished run ends the task as not completed.
            task.Start();
            task.End(Calculation.ControlState == CalculationControlState.Complete);
        }
        // The task is written to its own update path, not to the .task file it was loaded from.
        new ValrefenDataContractSerializer<CalculationTask>().SaveFile(AssemblyData.AssemblyVersion, task, task.TaskUpdateFilePath);
    }

    #endregion

    #region Calculation

    /// <summary>
    /// Starts radiosity on the opened environment and returns; the progress timer follows it to
    /// the calc points and raises CalculationComplete.
    /// </summary>
    public void Calculate()
    {
        // Without an opened environment, Calculate returns without raising any event.
        if (!EnvironmentInitialized)
            return;
        // A fresh Calculation is announced before CalculationStarting, so listeners attach to the
        // new object.
        Calculation = new CalculationParameters
        {
            ControlState = CalculationControlState.InProgress,
            ProgressState = CalculationProgressState.InitializingCalculation
        };
        CalculationParametersInitialized?.Invoke();
        LastRadiosityStepCount = 0;
        CalculationStepRequested = false;
        // This stopwatch times both the radiosity phase and the whole run.
        CalculationTimer = Stopwatch.StartNew();
        CalculationStarting?.Invoke();

        SetRadiosityParameters();
        SetDaylightParameters();
        // The sun-below-horizon warning applies only to point-in-time daylight, not to annual
        // runs.
        if (Daylighting.DaylightEnabled && !Daylighting.AnnualDaylightEnabled && !Daylighting.SolarDiscAboveHorizon)
            DaylightingSunBelowHorizon?.Invoke();
        if (AnnualDaylightCalculation)
        {
            // The calc points that measure illuminance are the annual meters; the engine takes
            // them before radiosity.
            AnnualDaylightCalcPointsDefinitions = CalcPointsDefinitions;
            // CalcPointsSeries is known to be non-null here, because AnnualDaylightCalculation
            // requires it. A series whose Metrics flags include Illuminance becomes a meter; a
            // series without that flag is left out.
            AnnualDaylightCalcPointsSeries = new SeriesGroup(CalcPointsSeries.Series.Where(series => series.Metrics.HasFlag(Metric.Illuminance)));
            CreateAnnualDaylightMeters();
        }

        // If the engine refuses to start, the run ends as Canceled and the timer never starts, so
        // CompleteCalculation does not run.
        if (!Helios.HeliosWrapper.StartRadiosityCalculation(Daylighting.DaylightEnabled, 0, Radiosity.LightAbsorbed.ExteriorStoppingCriterion, Radiosity.LightAbsorbed.InteriorStoppingCriterion))
        {
            Calculation.ControlState = CalculationControlState.Canceled;
            CalculationCanceled?.Invoke();
            return;
        }
        ProgressUpdateTimer.SynchronizingObject = ThreadSyncronizingObject;
        // The poll interval comes from the new Calculation object.
        ProgressUpdateTimer.Interval = Calculation.UpdateProgressInterval;
        ProgressUpdateTimer.Start();
    }

    /// <summary>
    /// All four conditions must hold: daylight on, annual daylight on, an engine that supports it,
    /// and loaded calc-point series.
    /// </summary>
    private bool AnnualDaylightCalculation => Daylighting.DaylightEnabled && Daylighting.AnnualDaylightEnabled && AnnualDaylightCapable && CalcPointsSeries != null;

    public void PauseResumeCalculation()
    {
        // This toggles only between InProgress and Paused; in any other state it only raises
        // progress.
        if (Calculation.ControlState == CalculationControlState.InProgress)
        {
            Helios.HeliosWrapper.SuspendRadiosityCalculation();
            Calculation.ControlState = CalculationControlState.Paused;
        }
        else if (Calculation.ControlState == CalculationControlState.Paused)
        {
            Helios.HeliosWrapper.ResumeRadiosityCalculation();
            Calculation.ControlState = CalculationControlState.InProgress;
        }
        TryUpdateProgress();
    }

    /// <summary>
    /// Runs one more radiosity step of a paused calculation, then pauses again.
    /// </summary>
    public void NextCalculationStep()
    {
        // The control state stays Paused. The timer keeps polling while paused, and the poll that
        // sees the next step suspends the engine again.
        if (Calculation.ControlState != CalculationControlState.Paused)
            return;
        CalculationStepRequested = true;
        Helios.HeliosWrapper.ResumeRadiosityCalculation();
    }

    public void CancelCalculation()
    {
        // Cancel only stops the engine and sets flags. The next poll turns them into the Canceled
        // state, and CompleteCalculation raises CalculationCanceled.
        Helios.HeliosWrapper.StopRadiosityCalculation();
        Helios.HeliosWrapper.StopMeterCalculation();
        Calculation.CalculationCanceled = true;
        Calculation.CalcPointsCanceled = true;
        // Radiosity counts as stopped early only if the progress state was still ordered before
        // the calc-point phase.
        Calculation.RadiosityStoppedBeforeCompletion = Calculation.ProgressState < CalculationProgressState.CalcPointsCalculating;
        Calculation.CalcPointsStoppedBeforeCompletion = true;
    }

    private void ProgressUpdateTimer_Elapsed(object sender, ElapsedEventArgs e)
    {
        // From the calc-point phase on, the timer is re-armed only while the annual meters are
        // calculating.
        if (AnnualDaylightMetersCalculating || Calculation.ProgressState >= CalculationProgressState.CalcPointsCalculating)
        {
            // The calc points report through CalcValuesCalculated; annual daylight meters
            // started the timer to be polled while their arrays calculate.
            if (AnnualDaylightMetersCalculating)
            {
                Calculation.Duration = CalculationTimer.Elapsed;
                TryUpdateProgress();
                ProgressUpdateTimer.Start();
            }
            return;
        }
        // Once radiosity ends, CompleteCalculation runs in this handler, on the timer's thread or
        // the synchronizing object's thread.
        if (UpdateRadiosityProgress())
            CompleteCalculation();
        else
            ProgressUpdateTimer.Start();
    }

    /// <summary>
    /// Reads the engine's radiosity progress into Calculation; true once radiosity has ended.
    /// </summary>
    private bool UpdateRadiosityProgress()
    {
        int steps = 0;
        // The engine reports the fraction still unabsorbed, so absorbed is 1 minus it; for
        // example, 0.25 remaining gives 0.75 absorbed. The defaults of 1 give 0 if the values are
        // left unchanged.
        double exterior = 1, interior = 1;
        Helios.HeliosWrapper.GetRadiosityStatistics(ref steps, ref exterior, ref interior);
        Calculation.RadiosityStepCount = steps;
        Calculation.LightAbsorbedExterior = 1 - exterior;
        Calculation.LightAbsorbedInterior = 1 - interior;
        Calculation.Duration = CalculationTimer.Elapsed;
        // After a cancel, the progress state is frozen at the phase in which the cancel happened.
        if (Calculation.ControlState != CalculationControlState.Canceled && Calculation.CalculationCanceled)
            Calculation.ControlState = CalculationControlState.Canceled;
        else
            Calculation.ProgressState = RadiosityProgressState(Helios.HeliosWrapper.GetRadiosityCalculationState(), Daylighting.DaylightEnabled);

        if (steps > LastRadiosityStepCount)
        {
            LastRadiosityStepCount = steps;
            CalculationStep?.Invoke();
            UpdateDisplayViewers();
            if (CalculationStepRequested)
            {
                CalculationStepRequested = false;
                Helios.HeliosWrapper.SuspendRadiosityCalculation();
            }
        }
        TryUpdateProgress();
        // Progress is raised before completion is checked, so the last poll reports the final
        // statistics.
        return Helios.HeliosWrapper.IsRadiosityCalculationComplete();
    }

    /// <summary>
    /// The progress state of an engine radiosity phase.
    /// </summary>
    public static CalculationProgressState RadiosityProgressState(HR_CalculationState state, bool daylight)
    {
        // Unlisted engine states map to the interior phase for daylight runs and to the electric
        // phase otherwise.
        switch (state)
        {
            case HR_CalculationState.RadCalcDaylight: return CalculationProgressState.DirectSunlight;
            case HR_CalculationState.RadCalcDirect: return CalculationProgressState.DirectElectric;
            case HR_CalculationState.RadCalcSkylight: return CalculationProgressState.DirectSkylight;
            case HR_CalculationState.RadCalcExtIndirect: return CalculationProgressState.RadiosityExterior;
            case HR_CalculationState.RadTransferIndirect: return CalculationProgressState.DaylightTransition;
            case HR_CalculationState.RadCalcIntIndirect: return CalculationProgressState.RadiosityInterior;
            default: return daylight ? CalculationProgressState.RadiosityInterior : CalculationProgressState.RadiosityElectric;
        }
    }

    /// <summary>
    /// After radiosity: annual daylight meters, then calc points, then, with AutoFinalize, the
    /// solution and its summary, and then the completion.
    /// </summary>
    private void CompleteCalculation()
    {
        // The radiosity time runs from Calculate to the poll that saw the end, so it can include
        // up to one poll interval.
        Calculation.CalculationTimes.Radiosity = CalculationTimer.Elapsed;
        if (!Calculation.CalculationCanceled)
        {
            GetEnvironmentParameters();
            GetDaylightParameters();
            var calcPointsStart = CalculationTimer.Elapsed;
            // The annual meters are calculated before the calc points, and both are timed
            // together.
            if (AnnualDaylightCalculation)
                CalculateAnnualDaylightResultsData();
            CalculateCalcPoints();
            Calculation.CalculationTimes.CalcPoints = CalculationTimer.Elapsed - calcPointsStart;
        }
        // The stopwatch stops before the cancel check, so a canceled run also records its final
        // duration.
        CalculationTimer.Stop();
        Calculation.Duration = CalculationTimer.Elapsed;

        if (Calculation.CalculationCanceled)
        {
            Calculation.ControlState = CalculationControlState.Canceled;
            TryUpdateProgress();
            CalculationCanceled?.Invoke();
            return;
        }
        // Saved before either state says Complete: a caller waiting on them saves it next, and the
        // two saves must not write the same files at once.
        if (AutoFinalize)
            SaveEnvironment();
        // Complete in both states at once: a caller waiting on the progress state reads the control state next.
        Calculation.ControlState = CalculationControlState.Complete;
        Calculation.ProgressState = CalculationProgressState.Complete;
        TryUpdateProgress();
        CalculationComplete?.Invoke();
        // Viewers redraw after the completion event, from the final solution.
        UpdateDisplayViewers();
    }

    /// <summary>
    /// Progress of the current phase and of the whole calculation, each 0 to 1 (negative when
    /// unknown), and a line on the phase. The progress states' values are the whole
    /// calculation's percent at the start of each phase, so a phase spans up to the next state.
    /// </summary>
    public void GetProgress(ref double progress, ref double progressTotal, ref string message)
    {
        var state = Calculation.ProgressState;
        if (state == CalculationProgressState.Complete)
            progress = 1;
        else if (state == CalculationProgressState.CalcPointsCalculating)
            progress = Calculation.CalcValuesCount > 0 ? (double)Calculation.CalcValuesCalculated / Calculation.CalcValuesCount : -1;
        else if (state >= CalculationProgressState.DirectSunlight && state <= CalculationProgressState.RadiosityInterior)
        {
            // The target is the light absorbed when the interior stopping criterion is met. For
            // example, a criterion of 0.05 gives a target of 0.95, and 0.475 absorbed gives
            // progress 0.5, capped at 1.
            var target = 1 - Radiosity.LightAbsorbed.InteriorStoppingCriterion;
            progress = target > 0 ? Math.Min(1, Calculation.LightAbsorbedInterior / target) : -1;
        }
        else
            progress = -1;

        // States ordered below None have no place in the overall percent.
        if (state < CalculationProgressState.None)
            progressTotal = -1;
        else
        {
            // next is the smallest state value above the current one. The highest state has none,
            // so it falls back to itself and the total equals that state's own percent.
            var next = Enum.GetValues(typeof(CalculationProgressState)).Cast<CalculationProgressState>().Where(s => s > state).DefaultIfEmpty(state).Min();
            // An unknown phase progress of -1 counts as 0, placing the total at the phase start.
            // For example, if a state were 40 and the next 60, a progress of 0.5 would give (40 +
            // 10) / 100 = 0.5.
            progressTotal = ((int)state + Math.Max(progress, 0) * ((int)next - (int)state)) / 100.0;
        }

        message = state == CalculationProgressState.CalcPointsCalculating
            ? $"{state}: {Calculation.CalcValuesCalculated} of {Calculation.CalcValuesCount} values"
            : $"{state}: step {Calculation.RadiosityStepCount}, {Calculation.LightAbsorbedInterior:P1} absorbed";
    }

    private void TryUpdateProgress()
    {
        // This is raised on every poll, on pause and resume, and at the end of a run.
        CalculationProgress?.Invoke();
    }

    private static List<Metric> GetResultsMetrics(IEnumerable<SeriesResult> results)
    {
        // Null results give null rather than an empty list; each metric appears once.
        return results?.Select(r => r.Metric).Distinct().ToList();
    }

    #endregion
}
