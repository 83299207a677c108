namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Represents a task progress information.
    /// </summary>
    public class TaskProgressInfo
    {
        /// <summary>
        /// Gets the progress text.
        /// </summary>
        public string ProgressText { get; private set; }

        /// <summary>
        /// Initializes a new instance of the TaskProgressInfo class with the specified progress text.
        /// </summary>
        public TaskProgressInfo(string progressText)
        {
            // The text is stored as given; null is not rejected.
            ProgressText = progressText;
        }
    }
}
