using System;
using System.Runtime.Serialization;
using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// Provides a data model for a HELIOS++ calculation task, used to communicate task progress between Othello and a HELIOS++ process.
    /// </summary>
    [DataContract(Namespace = "")]
    public class CalculationTask
    {
        /// <summary>
        /// Task identifier which defines a task definition filepath (e.g. could refer to a scanning configuration XML file) in the calculation operator's CalcPoints GeoJSON.
        /// </summary>
        [DataMember]
        public string CalculationId { get; set; }

        /// <summary>
        /// Task identifier which defines a LAS/LAZ filepath in the simulation operator's CalcPoints GeoJSON.
        /// </summary>
        [DataMember]
        public string CalcPointsLayerId { get; set; }

        /// <summary>
        /// Task identifier which defines the Id of the CalcPoints GeoJSON feature which called for its creation in the calculation operator. 
        /// This feature is used to define the simulation scene and surface parameters.
        /// </summary>
        [DataMember]
        public string ParentId { get; set; }

        /// <summary>
        /// Task identifier for HELIOS++, which defines the simulation environment filepath, which defines the world filepath (and a materials filepath and photometry filepath contained therein).
        /// </summary>
        [DataMember]
        public string EnvironmentFilePath { get; set; }

        /// <summary>
        /// User-specified folder path, to which the simulation process can write Update files which represent its current state and detail task progress in JSON format (UTF-8 encoded).
        /// </summary>
        [DataMember]
        public string TaskUpdateFolderPath { get; set; }

        /// <summary>
        /// Task identifier which defines the absolute Local (civil) date-time at which the task will start.
        /// </summary>
        [DataMember]
        public DateTime StartTime { get; set; }

        /// <summary>
        /// Task identifier which defines the absolute Local (civil) date-time at which the task will and.
        /// </summary>
        [DataMember]
        public DateTime EndTime { get; set; }

        /// <summary>
        /// Task identifier which defines the calculation mode (calculation type).
        /// </summary>
        [DataMember]
        public CalculationTaskMode Mode { get; set; }

        /// <summary>
        /// Work in Progress -- Task identifier which defines the calculation parameters.
        /// </summary>
        [DataMember]
        public CalculationParameters Calculation { get; set; } = new CalculationParameters();

        /// <summary>
        /// Work in Progress -- Calculation Task Status (written to Update files, initial template status, reasons for task status changes, current stage of calculation status, etc.
        /// </summary>
        [DataMember(Name = "Status")]
        private CalculationTaskStatus _Status;

        /// <summary>
        /// Returns the calculation task status
        /// </summary>
        public CalculationTaskStatus Status
        {
            get
            {
                return _Status;
            }
        }

        /// <summary>
        /// Default constructor
        /// </summary>
        /// <param name="calculationId"></param>
        /// <param name="calcPointsLayerId"></param>
        /// <param name="parentId"></param>
        /// <param name="environmentFilePath"></param>
        /// <param name="taskUpdateFolderPath"></param>
        public CalculationTask(string calculationId, string calcPointsLayerId, string parentId, string environmentFilePath, string taskUpdateFolderPath)
        {
            this.CalculationId = calculationId;
            this.CalcPointsLayerId = calcPointsLayerId;
            this.EnvironmentFilePath = environmentFilePath;
            this.ParentId = parentId;
            this.TaskUpdateFolderPath = taskUpdateFolderPath;
        }

        /// <summary>
        /// Starts the calculation task
        /// </summary>
        public void Start()
        {
            // The time is recorded in UTC even though the member comment describes local time.
            this.StartTime = DateTime.UtcNow;
            this._Status = CalculationTaskStatus.Started;
        }

        /// <summary>
        /// Ends the calculation task
        /// </summary>
        /// <param name="taskWasSuccessful"></param>
        public void End(bool taskWasSuccessful)
        {
            this.EndTime = DateTime.UtcNow;
            if (taskWasSuccessful)
            {
                this._Status = CalculationTaskStatus.Completed;
            }
            else
            {
                this._Status = CalculationTaskStatus.Stopped;
            }
        }

        /// <summary>
        /// Manually ends the calculation task with the specified status
        /// </summary>
        public void EndWithStatus(CalculationTaskStatus status)
        {
            // Only the status changes here. EndTime is left as it was.
            this._Status = status;
        }

        /// <summary>
        /// Closes the calculation task
        /// </summary>
        public void Close()
        {
            // Only a Completed task moves to Closed. Tasks in any other status keep it.
            if (this.Status == CalculationTaskStatus.Completed)
            {
                this._Status = CalculationTaskStatus.Closed;
            }
        }

        /// <summary>
        /// Returns the task update file name
        /// </summary>
        public string TaskUpdateFilePath
        {
            get
            {
                // This reads the local DateTime.Now ticks as milliseconds since 0001-01-01, so
                // every call yields a new name. Two calls in the same millisecond give the same
                // path.
                long millisSinceDotNetEpoch = Convert.ToInt64(TimeSpan.FromTicks(DateTime.Now.Ticks).TotalMilliseconds);
                string taskUpdateFileName = $"{System.IO.Path.GetFileNameWithoutExtension(this.EnvironmentFilePath)}.{CalculationId}.{millisSinceDotNetEpoch}.task";
                return System.IO.Path.Combine(this.TaskUpdateFolderPath, taskUpdateFileName);
            }
        }
    }
}
