using Valrefen.Core;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.WeatherData;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Represents a task completion information.
    /// </summary>
    public class TaskCompletionInfo
    {
        /// <summary>
        /// Gets the marked task.
        /// </summary>
        public CalculationTask Task { get; private set; }

        /// <summary>
        /// Gets a value indicating whether the task was saved and closed.
        /// </summary>
        public bool WasSavedAndClosed { get; private set; }

        /// <summary>
        /// Initializes a new instance of the TaskCompletionInfo class with the specified marked task and indicator to decide whether the task was saved and closed.
        /// </summary>
        public TaskCompletionInfo(CalculationTask task, bool wasSavedAndClosed)
        {
            // Both values are set only here, so a completion result cannot change after it has
            // been created.
            Task = task;
            WasSavedAndClosed = wasSavedAndClosed;
        }
    }

    /// <summary>
    /// Service für Task-Management und -Serialisierung
    /// </summary>
    public class TaskManagementService: ITaskManagementService
    {
        private readonly ValrefenDataContractSerializer<CalculationTask> _taskSerializer;

        /// <summary>
        /// Initializes a new instance of the TaskManagementService class with the specified task serializer.
        /// </summary>
        public TaskManagementService(ValrefenDataContractSerializer<CalculationTask> taskSerializer)
        {
            // Validate taskSerializer
            if (taskSerializer == null)
            {
                "TaskManagementService constructor: taskSerializer is null".Log();
                // Failing here makes the later null checks on _taskSerializer unreachable for
                // objects built through this constructor.
                throw new ArgumentNullException(nameof(taskSerializer));
            }
            
            _taskSerializer = taskSerializer;
        }

        /// <summary>
        /// Lädt eine Calculation-Task-Datei
        /// </summary>
        public CalculationTask? LoadCalculationTask(string envPath)
        {
            // Validate input
            if (string.IsNullOrEmpty(envPath))
            {
                "TaskManagementService.LoadCalculationTask: envPath is null or empty, returning null".Log();
                return null;
            }

            if (_taskSerializer == null)
            {
                $"TaskManagementService.LoadCalculationTask: _taskSerializer is null for path '{envPath}', returning null".Log();
                return null;
            }

            // Every failure path logs and returns null, so callers must treat null as "no task
            // available" and not as an error to rethrow.
            try
            {
                string? filepath = null;
                try
                {
                    // The task file sits next to the given file with its extension replaced, for
                    // example "C:\p\model.env" becomes "C:\p\model.task".
                    filepath = Path.ChangeExtension(envPath, ".task");
                }
                catch (Exception ex)
                {
                    ex.Log($"TaskManagementService.LoadCalculationTask: Exception changing extension for path '{envPath}'");
                    return null;
                }

                if (string.IsNullOrEmpty(filepath))
                {
                    $"TaskManagementService.LoadCalculationTask: filepath is null or empty after extension change for path '{envPath}', returning null".Log();
                    return null;
                }

                if (!File.Exists(filepath))
                {
                    $"TaskManagementService.LoadCalculationTask: Task file does not exist: '{filepath}', returning null".Log();
                    return null;
                }

                ValrefenDataContractSerializationObject<CalculationTask>? serializationObject = _taskSerializer.LoadFile(filepath);
                if (serializationObject == null)
                {
                    $"TaskManagementService.LoadCalculationTask: LoadFile returned null for path '{filepath}', returning null".Log();
                    return null;
                }

                if (serializationObject.DataObject == null)
                {
                    $"TaskManagementService.LoadCalculationTask: DataObject is null for path '{filepath}', returning null".Log();
                    return null;
                }

                return serializationObject.DataObject;
            }
            catch (Exception ex)
            {
                ex.Log($"TaskManagementService.LoadCalculationTask: Exception loading task from path '{envPath}'");
                return null;
            }
        }
        
        /// <summary>
        /// Markiert einen Task als abgeschlossen und speichert ihn
        /// </summary>
        public TaskCompletionInfo? MarkCompleted(CalculationTask? task, bool mustBeExoprted = true)
        {
            if (task == null)
            {
                "TaskManagementService.MarkCompleted: task is null, returning null".Log();
                return null;
            }

            try
            {
                if (task.Calculation == null)
                {
                    "TaskManagementService.MarkCompleted: task.Calculation is null for task, returning null".Log();
                    return null;
                }

                // Also states the rule mustBeExoprted == false forces local completion even when
                // Revit is running.
                bool wasSavedAndClosed = false;
                
                // Check if Revit is actually running before trying to export
                bool revitIsRunning = mustBeExoprted && IsRevitRunning();
                
                // If Revit is not running, force local completion (no Revit exports available)
                CalculationControlState newControlState;
                // When an export is not requested the Revit check is skipped entirely, and the
                // state is always CompleteWithoutExport.
                if (revitIsRunning)
                {
                    newControlState = CalculationControlState.Complete;
                }
                else
                {
                    newControlState = CalculationControlState.CompleteWithoutExport;
                }
                // The control state is set before the task is ended, so it is already in place
                // when End or EndWithStatus runs and when the file is saved.
                task.Calculation.ControlState = newControlState;
                
                // Only wait for Revit completion message if Revit is running and we need export
                bool shouldWaitForRevit = mustBeExoprted && revitIsRunning;

                // Only end the task with export if Revit is actually running
                // If Revit is not running, complete it locally
                try
                {
                    if (shouldWaitForRevit)
                    {
                        // Try to export via Revit (only if Revit is running)
                        task.End(true);
                    }
                    else
                    {
                        // Force local completion (no Revit exports available or Revit not running)
                        task.EndWithStatus(CalculationTaskStatus.Completed);
                    }
                }
                catch (Exception ex)
                {
                    // A failure here is logged and swallowed so that the save below still runs.
                    ex.Log("TaskManagementService.MarkCompleted: Exception ending task");
                    // Still continue to save the task file even if ending fails
                }

                // Save the updated CalculationTask file so the viewer sees the completed status,
                // even if the Revit update does not arrive.
                SaveTaskFile(task);

                // True only when export through Revit was requested and attempted; it does not
                // report whether the save succeeded.
                wasSavedAndClosed = shouldWaitForRevit;

                try
                {
                    return new TaskCompletionInfo(task, wasSavedAndClosed);
                }
                catch (Exception ex)
                {
                    ex.Log("TaskManagementService.MarkCompleted: Exception creating TaskCompletionInfo");
                    return null;
                }
            }
            catch (Exception ex)
            {
                ex.Log("TaskManagementService.MarkCompleted: Unexpected exception marking task completed");
                return null;
            }
        }
        
        /// <summary>
        /// Checks if Revit is actually running by looking for a Revit process
        /// </summary>
        private bool IsRevitRunning()
        {
            try
            {
                // Both spellings reduce to "Revit" after the extension is removed, so the same
                // process name is queried twice.
                string[] revitProcessNames = new[] { "Revit", "Revit.exe" };
                
                // Validate array is not null or empty
                if (revitProcessNames == null || revitProcessNames.Length == 0)
                {
                    "TaskManagementService.IsRevitRunning: revitProcessNames is null or empty, returning true (safe default)".Log();
                    // Returning true sends the caller down the export path, so any doubt favours
                    // waiting for Revit over local completion.
                    return true; // Assume Revit is running to be safe
                }
                
                // Loop through all Revit process names
                foreach (var processName in revitProcessNames)
                {
                    if (!string.IsNullOrEmpty(processName))
                    {
                        try
                        {
                            string nameWithoutExtension = processName.Replace(".exe", "");
                            if (string.IsNullOrEmpty(nameWithoutExtension))
                            {
                                continue;
                            }
                            
                            var processes = System.Diagnostics.Process.GetProcessesByName(nameWithoutExtension);
                            if (processes != null && processes.Length > 0)
                            {
                                // Any matching process counts, whether or not it belongs to the
                                // current user or session.
                                return true;
                            }
                        }
                        catch (Exception ex)
                        {
                            ex.Log($"TaskManagementService.IsRevitRunning: Exception checking for process '{processName}'");
                        }
                    }
                }
                
                // Reached only when every lookup either found no process or threw.
                return false;
            }
            catch (Exception ex)
            {
                ex.Log("TaskManagementService.IsRevitRunning: Exception checking if Revit is running, returning true (safe default)");
                // If we can't check, assume Revit is running to be safe
                return true;
            }
        }

        /// <summary>
        /// Saves the task file using the task serializer.
        /// </summary>
        public void SaveTaskFile(CalculationTask task)
        {
            // Validate inputs
            if (task == null)
            {
                "TaskManagementService.SaveTaskFile: task is null, cannot save".Log();
                // Save failures are logged and never thrown, so callers cannot tell whether the
                // file was written.
                return;
            }

            if (_taskSerializer == null)
            {
                "TaskManagementService.SaveTaskFile: _taskSerializer is null, cannot save task".Log();
                return;
            }

            // The file is written to TaskUpdateFilePath, not to the path the task was loaded from.
            if (string.IsNullOrEmpty(task.TaskUpdateFilePath))
            {
                "TaskManagementService.SaveTaskFile: task.TaskUpdateFilePath is null or empty, cannot save task".Log();
                return;
            }

            try
            {
                var version = AssemblyData.AssemblyVersion;
                if (string.IsNullOrEmpty(version.ToString()))
                {
                    "TaskManagementService.SaveTaskFile: AssemblyData.AssemblyVersion is null or empty, using empty string".Log();
                }
                
                // The assembly version is stored together with the task in the saved file.
                _taskSerializer.SaveFile(version, task, task.TaskUpdateFilePath);
            }
            catch (Exception ex)
            {
                ex.Log($"TaskManagementService.SaveTaskFile: Error saving task to path '{task.TaskUpdateFilePath}'");
            }
        }
    }
}
