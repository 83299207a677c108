using System.ComponentModel;
using Valrefen.Helios;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Represents a single row in the batch calculation grid with properties for binding and change notification.
    /// </summary>
    public class HeliosCalculationBatchRow : IHeliosCalculationBatchRow, INotifyPropertyChanged
    {
        private bool _calculate;
        private string? _name;
        private string? _status;
        private string? _calculationState;
        private string? _calculationProgress;
        private string? _filePath;
        private CalculationTask? _task;
        private string _comments;
        private CommentState _commentState;

        public HeliosCalculationBatchRow()
        {
            // The comment state is created once per row and handed this row. It is exposed
            // read-only, so it is never replaced.
            _commentState = new CommentState(this);
            // Comments starts as an empty string so the non-nullable property holds a value before
            // any message is generated.
            _comments = string.Empty;
        }

        /// <summary>
        /// Gets or sets whether this calculation should be executed in the batch.
        /// </summary>
        public bool Calculate
        {
            get => _calculate;
            set
            {
                // The event is raised only on a real change, so setting the same flag again does
                // not make bound views refresh.
                if (_calculate != value)
                {
                    _calculate = value;
                    OnPropertyChanged(nameof(Calculate));
                }
            }
        }

        /// <summary>
        /// Gets or sets the name/title of the calculation.
        /// </summary>
        public string? Name
        {
            get => _name;
            set
            {
                // Null and empty compare equal here, so setting "" over null raises no event and
                // keeps null stored. A change from "" to "a" does raise one. The other string
                // setters follow the same rule.
                if ((_name ?? "") != (value ?? ""))
                {
                    _name = value;
                    OnPropertyChanged(nameof(Name));
                }
            }
        }

        /// <summary>
        /// Gets or sets the current status of the calculation.
        /// </summary>
        public string? Status
        {
            get => _status;
            set
            {
                if ((_status ?? "") != (value ?? ""))
                {
                    _status = value;
                    OnPropertyChanged(nameof(Status));
                }
            }
        }

        /// <summary>
        /// Gets or sets the calculation state.
        /// </summary>
        public string? CalculationState
        {
            get => _calculationState;
            set
            {
                if ((_calculationState ?? "") != (value ?? ""))
                {
                    _calculationState = value;
                    OnPropertyChanged(nameof(CalculationState));
                }
            }
        }

        /// <summary>
        /// Gets or sets the progress of the calculation.
        /// </summary>
        public string? CalculationProgress
        {
            get => _calculationProgress;
            set
            {
                if ((_calculationProgress ?? "") != (value ?? ""))
                {
                    _calculationProgress = value;
                    OnPropertyChanged(nameof(CalculationProgress));
                }
            }
        }

        /// <summary>
        /// Gets or sets the file path of the calculation.
        /// </summary>
        public string? FilePath
        {
            get => _filePath;
            set
            {
                if ((_filePath ?? "") != (value ?? ""))
                {
                    _filePath = value;
                    OnPropertyChanged(nameof(FilePath));
                }
            }
        }

        /// <summary>
        /// Gets or sets the CalculationTask associated with this row.
        /// </summary>
        public CalculationTask? Task
        {
            get => _task;
            set
            {
                // Assigning the same task again raises no event.
                if (_task != value)
                {
                    _task = value;
                    OnPropertyChanged(nameof(Task));
                }
            }
        }

        /// <summary>
        /// Gets or sets the comments column displayed in the grid.
        /// Do not set directly; use the CommentState property for comment management.
        /// </summary>
        public string Comments
        {
            get => _comments;
            set
            {
                if ((_comments ?? "") != (value ?? ""))
                {
                    _comments = value;
                    OnPropertyChanged(nameof(Comments));
                }
            }
        }

        /// <summary>
        /// Gets the comment state manager for this row.
        /// </summary>
        public CommentState CommentState => _commentState;

        /// <summary>
        /// Updates the Comments display property based on the current comment state.
        /// </summary>
        public void UpdateCommentsInternal()
        {
            // This goes through the Comments setter, so the grid is told only when the generated
            // message text differs from what is shown.
            Comments = _commentState.GenerateMessage();
        }

        /// <summary>
        /// Event raised when any property value changes, required for INotifyPropertyChanged.
        /// </summary>
        public event PropertyChangedEventHandler? PropertyChanged;

        /// <summary>
        /// Raises the PropertyChanged event.
        /// </summary>
        protected void OnPropertyChanged(string propertyName)
        {
            // The null-conditional reads the handler once, so a subscriber leaving between the
            // check and the call cannot cause a null reference.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
