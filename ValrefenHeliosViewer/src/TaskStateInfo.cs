namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Represents a task state information.
    /// </summary>
    public class TaskStateInfo
    {
        /// <summary>
        /// Gets the state name of the task.
        /// </summary>
        public string StateName { get; private set; }

        /// <summary>
        /// Initializes a new instance of the TaskStateInfo class with the specified state name.
        /// </summary>
        public TaskStateInfo(string stateName)
        {
            // The name is stored as given; null is not rejected.
            StateName = stateName;
        }
    }
}
