/*
 * Tracks calculation tasks through *.task files in the user's local temporary tasks folder,
 * rescanned at most once per UpdateInterval milliseconds when Update is called. Each readable file
 * is checked against an in-memory dictionary keyed by calculation id. Tracked tasks raise
 * TaskCompleted or ViewerClosed and lose their file, while untracked ones are kept, adopted or
 * deleted by status and file age. The status form shows the Started tasks, serialized with the
 * assembly version.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Core.Serialization;
using Valrefen.Helios;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class CalculationTaskManager
{
    public delegate void TaskCompletedEventHandler(CalculationTask task);

    public delegate void ViewerClosedEventHandler(CalculationTask task);

    private CalculationStatusForm statusForm;

    /// <summary>
    /// Keyed by CalculationId, so a second task with the same id replaces the first.
    /// </summary>
    private Dictionary<string, CalculationTask> tasks = new();

    private Stopwatch updateTimer = new();

    /// <summary>
    /// Elapsed stopwatch milliseconds at the last refresh; starting at zero, the first Update
    /// refreshes only once 2000 ms have passed since construction.
    /// </summary>
    private long previousUpdateTime;

    private ValrefenDataContractSerializer<CalculationTask> taskSerializer;

    public long UpdateInterval { get; set; }

    public event TaskCompletedEventHandler TaskCompleted;

    public event ViewerClosedEventHandler ViewerClosed;

    public CalculationTaskManager()
    {
        UpdateInterval = 2000L;
        updateTimer.Start();
        statusForm = new CalculationStatusForm(this);
        taskSerializer = new ValrefenDataContractSerializer<CalculationTask>();
        // Load errors surface as exceptions, which LoadTaskFromFile catches and turns into a
        // skipped task.
        taskSerializer.PropagateExceptions = true;
    }

    /// <summary>
    /// Rescans on every call, ignoring UpdateInterval, with the same events and deletions as a
    /// timed Update.
    /// </summary>
    public List<CalculationTask> GetActiveTasks()
    {
        return UpdateTasksFromFiles();
    }

    public void AddTask(CalculationTask task)
    {
        tasks[task.CalculationId] = task;
    }

    public void Update()
    {
        if (ShouldUpdate())
        {
            UpdateTasksFromFiles();
            UpdateStatusForm();
            // Taken after the scan, so the interval counts from the end of the previous refresh.
            previousUpdateTime = updateTimer.ElapsedMilliseconds;
        }
    }

    private bool ShouldUpdate()
    {
        // Example: previous 3000, elapsed 4999 gives 1999, which is below 2000, so no refresh; at
        // 5000 the difference is 2000 and it runs.
        return updateTimer.ElapsedMilliseconds - previousUpdateTime >= UpdateInterval;
    }

    private List<CalculationTask> UpdateTasksFromFiles()
    {
        var taskFolder = ApplicationData.FileSystem.UserLocalTemporaryCalculationTasksFolder;
        // Sorting by name fixes the order in which files are processed and events raised.
        var taskFiles = (from x in taskFolder.GetFiles("*.task")
            orderby x.Name
            select x).ToArray();

        var taskList = new List<CalculationTask>();
        foreach (var file in taskFiles)
        {
            // An unreadable file is skipped and left in place, so it is retried on the next scan.
            var task = LoadTaskFromFile(file.FullName);
            if (task is null)
                continue;

            ProcessTaskFile(task, file);

            if (task.Status == CalculationTaskStatus.Completed)
            {
                // Once its task file is deleted above, removes every file whose name holds the
                // calculation id, so a completed calculation leaves nothing behind; an untracked
                // one kept for four hours keeps its files too.
                if (!File.Exists(file.FullName))
                {
                    var filesAssoiciatedWithTask = taskFolder.GetFiles().Where(x => x.Name.Contains(task.CalculationId));
                    foreach (var taskFile in filesAssoiciatedWithTask)
                        DeleteTaskFile(taskFile);
                }
            }
            else
            {
                // Closed and Stopped tasks are returned as active too, even when their file was
                // just deleted.
                taskList.Add(task);
            }
        }
        return taskList;
    }

    private void ProcessTaskFile(CalculationTask task, FileInfo file)
    {
        if (tasks.ContainsKey(task.CalculationId))
        {
            // Replaces the stored task with the freshly read copy, so the dictionary mirrors the
            // file's status.
            tasks[task.CalculationId] = task;
            HandleTaskStatus(task, file);
        }
        else
        {
            HandleOrphanTaskFile(task, file);
        }
    }

    private void HandleTaskStatus(CalculationTask task, FileInfo file)
    {
        switch (task.Status)
        {
            case CalculationTaskStatus.Completed:
                // The handler runs before the delete; if it throws, the file stays and the event
                // fires again on the next scan.
                TaskCompleted?.Invoke(task);
                DeleteTaskFile(file);
                break;

            case CalculationTaskStatus.Closed:
                ViewerClosed?.Invoke(task);
                DeleteTaskFile(file);
                break;

            case CalculationTaskStatus.Stopped:
                // let the calculation wrap up, and trigger the TaskCompleted event in the future
                break;

            // Any other status removes the file of a tracked task.
            default:
                DeleteTaskFile(file);
                break;
        }
    }

    private void HandleOrphanTaskFile(CalculationTask task, FileInfo file)
    {
        switch (task.Status)
        {
            case CalculationTaskStatus.Completed:
            case CalculationTaskStatus.Closed:
                // Example: a file last written 3 hours ago is kept; one written 5 hours ago is
                // deleted.
                if (DateTime.UtcNow - file.LastWriteTimeUtc <= TimeSpan.FromHours(4))
                {
                    // let the calculation & results get to the viewer in case the manager window was closed
                    // but the message was never sent from the concurrent task
                }
                else
                {
                    DeleteTaskFile(file);
                }
                break;

            case CalculationTaskStatus.Stopped:
                // The file goes after 24 hours, yet the task is still cached and adopted below in
                // this same pass.
                if (DateTime.UtcNow - file.LastWriteTimeUtc > TimeSpan.FromHours(24))
                    DeleteTaskFile(file);

                TryAddCalculationInfoToCache(task);

                // let the calculation wrap up, and add it back to the manager
                tasks[task.CalculationId] = task;
                break;

            default:
                DeleteTaskFile(file);
                break;
        }
    }

    /// <summary>
    /// Reads the task's .calcInfo file as Json.NET JSON and adds its data to the shared cache under
    /// its own Id; nothing happens when no such file exists.
    /// </summary>
    private void TryAddCalculationInfoToCache(CalculationTask task)
    {
        var calculationInfoISerializable = new ValrefenDataContractSerializer<CalculationInfo>();
        calculationInfoISerializable.SerializationMode = Mode.JsonDotNetJson;
        var calcInfofilepath = FindCalcInfoFilePath(task);

        if (!string.IsNullOrEmpty(calcInfofilepath) && Path.Exists(calcInfofilepath))
        {
            calculationInfoISerializable.DeserializationMode = Mode.JsonDotNetJson;
            var serializedObject = calculationInfoISerializable.LoadFile(calcInfofilepath, null);
            ElumToolsCalculationManager.CalculationInfoCache.TryAdd(serializedObject.DataObject.Id, serializedObject.DataObject);
        }
    }

    private string? FindCalcInfoFilePath(CalculationTask task)
    {
        var directory = Path.GetDirectoryName(task.TaskUpdateFilePath);
        if (string.IsNullOrEmpty(directory) || !Directory.Exists(directory))
            return null;

        // The first file in enumeration order whose name contains the id wins.
        foreach (var file in Directory.GetFiles(directory, "*.calcInfo"))
            if (Path.GetFileNameWithoutExtension(file).Contains(task.CalculationId))
                return file;

        return null;
    }

    /// <summary>
    /// Any exception, not just a format error, yields null.
    /// </summary>
    private CalculationTask? LoadTaskFromFile(string filepath)
    {
        try
        {
            return taskSerializer.LoadFile(filepath, null).DataObject;
        }
        catch
        {
            return null;
        }
    }

    /// <summary>
    /// A failed delete is ignored; the file is met again on the next scan.
    /// </summary>
    private void DeleteTaskFile(FileInfo file)
    {
        try
        {
            file.Delete();
        }
        catch
        {
        }
    }

    private void UpdateStatusForm()
    {
        statusForm.txtCalcStatus.Text = GetStatusText();
    }

    public string GetStatusText()
    {
        // Only Started tasks are listed; Stopped and others are left out.
        List<CalculationTask> list = tasks.Values.Where((CalculationTask t) => t.Status == CalculationTaskStatus.Started).ToList();
        string serializedInfo =
            new ValrefenDataContractSerializer<List<CalculationTask>>().Serialize(AssemblyData.AssemblyVersion, list, true);
        // Prefixes local time with milliseconds, e.g. "14:03:07.125", then a newline and the
        // serialized list.
        return DateTime.Now.ToString("HH:mm:ss.fff") + Environment.NewLine + serializedInfo;
    }

    public string UpdateStatus()
    {
        return GetStatusText();
    }

    public void ShowForm()
    {
        // A new form replaces the field each time, so later refreshes write to the newest form
        // only.
        statusForm = new CalculationStatusForm(this);
        statusForm.Show();
    }

    /// <summary>
    /// Detaches the task from every calculation set that names it as active, then writes the sets
    /// back to the project information.
    /// </summary>
    internal void ResetCalculationGroups(CalculationTask task, Document doc)
    {
        var calculationSets = ExtensibleStorage.get_CalculationSets(doc.ProjectInformation);
        if (calculationSets is null)
        {
            // With no stored sets, an empty list is written so later reads find one.
            ExtensibleStorage.set_CalculationSets(doc.ProjectInformation, new List<RoomGroup>());
            return;
        }

        calculationSets.ForEach(x =>
        {
            if (x.ActiveCalculationId == task.CalculationId)
            {
                // Example: a set with ActiveCalculationId "abc" and a task id "abc" becomes empty;
                // sets with other ids are untouched.
                x.ActiveCalculationId = string.Empty;
            }
        });
        ExtensibleStorage.set_CalculationSets(doc.ProjectInformation, calculationSets);
    }
}
