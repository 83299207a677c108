/*
 * Defines plain data messages for calculation progress, commands and responses, plus status types
 * that implement ICalculationProgress and differ mainly in their StatusIndicator symbol. Every
 * constructor sets Timestamp to the current UTC time; all other properties are set by the caller,
 * in any order, after construction. The update, completed, completed-without-export and failed
 * types share the same lazily cached Message getter. Each of them keeps the stored text in
 * _Message and the prefixed form in _messageWithIndicator, and the setter resets the cache. No
 * type checks its fields, so ids, states and progress numbers are stored exactly as given.
 */
using Valrefen.Core.CalcPoints;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Plain message shape with Timestamp set to UTC at construction; a caller can overwrite it.
    /// </summary>
    public class CalculationProgressMessage
    {
        public string InstanceId { get; set; }
        public string FilePath { get; set; }
        public CalculationStatus Status { get; set; }
        /// <summary>
        /// Progress and ProgressTotal are stored with no range check. A ratio such as 25 of 100 is
        /// left to the reader to compute, and a zero total is not guarded here.
        /// </summary>
        public double Progress { get; set; }
        public double ProgressTotal { get; set; }
        public string ErrorMessage { get; set; }
        public DateTime Timestamp { get; set; }
        public string Message { get; set; }

        public CalculationProgressMessage()
        {
            Timestamp = DateTime.UtcNow;
        }
    }

    public class CalculationCommandMessage
    {
        public CalculationCommand Command { get; set; }
        public string InstanceId { get; set; }
        /// <summary>
        /// Parameters starts as an empty dictionary, so it is not null unless set to null.
        /// </summary>
        public Dictionary<string, object> Parameters { get; set; }
        public DateTime Timestamp { get; set; }

        public CalculationCommandMessage()
        {
            Timestamp = DateTime.UtcNow;
            // The dictionary is created for each instance, so two commands never share one
            // Parameters map unless a caller assigns the same one to both.
            Parameters = new Dictionary<string, object>();
        }
    }

    public class CalculationResponseMessage
    {
        public bool Success { get; set; }
        public string Message { get; set; }
        /// <summary>
        /// Data is typed as object, so a consumer must know or test its runtime type before using
        /// it. It stays null until set.
        /// </summary>
        public object Data { get; set; }
        public DateTime Timestamp { get; set; }

        public CalculationResponseMessage()
        {
            Timestamp = DateTime.UtcNow;
        }
    }

    /// <summary>
    /// Each message type below stamps Timestamp in UTC when built, not when sent, so retries keep
    /// the first time.
    /// </summary>
    public class CalculationProgressUpdate : ICalculationProgress
    {
        public string InstanceId { get; set; }
        public string FilePath { get; set; }
        public DateTime Timestamp { get; set; }
        public string CalculationId { get; set; }
        public string ControlState { get; set; }
        /// <summary>
        /// ControlState and ProgressState are plain strings here, so any text, including a
        /// placeholder, can be stored without an enum check.
        /// </summary>
        public string ProgressState { get; set; }
        public double Progress { get; set; }
        public double ProgressTotal { get; set; }
        /// <summary>
        /// _Message holds the text as it was set. _messageWithIndicator caches the prefixed form
        /// and is null whenever it needs rebuilding.
        /// </summary>
        private string _Message;
        private string _messageWithIndicator;
        /// <summary>
        /// The getter puts StatusIndicator and a space in front once and caches the result; null or
        /// empty gives the indicator alone. Text that already starts with the indicator is left as
        /// is, so "▶ x" stays "▶ x" and is not doubled.
        /// </summary>
        public string Message 
        { 
            get
            {
                // A null cache means either that there has been no read yet or that a set came
                // after the last read. Only then is the prefixed string built again.
                if (_messageWithIndicator == null)
                {
                    // Example: with _Message null or "", the getter returns "▶" alone, with no
                    // trailing space.
                    if (string.IsNullOrEmpty(_Message))
                    {
                        _messageWithIndicator = StatusIndicator;
                    }
                    else if (_Message.StartsWith(StatusIndicator))
                    {
                        // Text that already carries the symbol comes back unchanged. Passing a
                        // value read from Message back into the setter therefore still leaves one
                        // prefix.
                        _messageWithIndicator = _Message;
                    }
                    else
                    {
                        // Example: "Step 3" becomes "▶ Step 3", and later reads return that cached
                        // string without building it again.
                        _messageWithIndicator = StatusIndicator + " " + _Message;
                    }
                }
                return _messageWithIndicator;
            }
            set
            {
                // Setting clears the cache so the next read builds the prefix from the new text.
                _Message = value;
                _messageWithIndicator = null;
            }
        }
        /// <summary>
        /// StatusIndicator always returns the same constant, so the cached prefix can only go stale
        /// when _Message changes, and the setter handles that case.
        /// </summary>
        public string StatusIndicator => "▶";

        public CalculationProgressUpdate()
        {
            Timestamp = DateTime.UtcNow;
        }
    }

    public class CalculationStarted : ICalculationProgress
    {
        public string InstanceId { get; set; }
        public string FilePath { get; set; }
        public DateTime Timestamp { get; set; }
        public string CalculationId { get; set; }
        public string ControlState { get; set; }
        public string ProgressState { get; set; }
        /// <summary>
        /// Has no Message, so the started message carries only ids, states and this indicator.
        /// </summary>
        public string StatusIndicator => "▶";

        public CalculationStarted()
        {
            Timestamp = DateTime.UtcNow;
        }
    }

    public class CalculationCompleted : ICalculationProgress
    {
        public string InstanceId { get; set; }
        public string FilePath { get; set; }
        public DateTime Timestamp { get; set; }
        public string CalculationId { get; set; }
        public string ControlState { get; set; }
        public string ProgressState { get; set; }
        private string _Message;
        private string _messageWithIndicator;
        /// <summary>
        /// Same prefix rule as CalculationProgressUpdate.Message, with "✓".
        /// </summary>
        public string Message 
        { 
            get
            {
                // The cache check works as in CalculationProgressUpdate. Example: "Done" reads
                // back as "✓ Done".
                if (_messageWithIndicator == null)
                {
                    if (string.IsNullOrEmpty(_Message))
                    {
                        _messageWithIndicator = StatusIndicator;
                    }
                    else if (_Message.StartsWith(StatusIndicator))
                    {
                        _messageWithIndicator = _Message;
                    }
                    else
                    {
                        _messageWithIndicator = StatusIndicator + " " + _Message;
                    }
                }
                return _messageWithIndicator;
            }
            set
            {
                _Message = value;
                _messageWithIndicator = null;
            }
        }
        public string StatusIndicator => "✓";

        public CalculationCompleted()
        {
            Timestamp = DateTime.UtcNow;
        }
    }

    public class CalculationCompletedWithoutExport : ICalculationProgress
    {
        public string InstanceId { get; set; }
        public string FilePath { get; set; }
        public DateTime Timestamp { get; set; }
        public string CalculationId { get; set; }
        public string ControlState { get; set; }
        public string ProgressState { get; set; }
        private string _Message;
        private string _messageWithIndicator;
        /// <summary>
        /// Same prefix rule, with "⚠" to mark completion without export.
        /// </summary>
        public string Message 
        { 
            get
            {
                if (_messageWithIndicator == null)
                {
                    if (string.IsNullOrEmpty(_Message))
                    {
                        _messageWithIndicator = StatusIndicator;
                    }
                    else if (_Message.StartsWith(StatusIndicator))
                    {
                        _messageWithIndicator = _Message;
                    }
                    else
                    {
                        // Example: "No export path" reads as "⚠ No export path", and a null
                        // message reads as "⚠" alone.
                        _messageWithIndicator = StatusIndicator + " " + _Message;
                    }
                }
                return _messageWithIndicator;
            }
            set
            {
                _Message = value;
                _messageWithIndicator = null;
            }
        }
        public string StatusIndicator => "⚠";

        public CalculationCompletedWithoutExport()
        {
            Timestamp = DateTime.UtcNow;
        }
    }

    public class CalculationFailed : ICalculationProgress
    {
        public string InstanceId { get; set; }
        public string FilePath { get; set; }
        public DateTime Timestamp { get; set; }
        public string CalculationId { get; set; }
        public string ControlState { get; set; }
        public string ProgressState { get; set; }
        /// <summary>
        /// ErrorMessage holds the raw text without a prefix; only Message gets the "✗" indicator.
        /// </summary>
        public string ErrorMessage { get; set; }
        private string _Message;
        private string _messageWithIndicator;
        /// <summary>
        /// Message and ErrorMessage are set independently, and setting one never fills the other.
        /// When only ErrorMessage is set, Message reads as "✗" alone.
        /// </summary>
        public string Message 
        { 
            get
            {
                if (_messageWithIndicator == null)
                {
                    if (string.IsNullOrEmpty(_Message))
                    {
                        _messageWithIndicator = StatusIndicator;
                    }
                    else if (_Message.StartsWith(StatusIndicator))
                    {
                        _messageWithIndicator = _Message;
                    }
                    else
                    {
                        // Example: "Timeout" becomes "✗ Timeout", while "✗ Timeout" is returned as
                        // it stands.
                        _messageWithIndicator = StatusIndicator + " " + _Message;
                    }
                }
                return _messageWithIndicator;
            }
            set
            {
                _Message = value;
                // Setting null also clears the cache, so the next read returns "✗" alone.
                _messageWithIndicator = null;
            }
        }
        public string StatusIndicator => "✗";

        public CalculationFailed()
        {
            Timestamp = DateTime.UtcNow;
        }
    }
}
