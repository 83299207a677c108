using System;
using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// The state and outcome of one calculation: where it is, how far it got, and what the
    /// radiosity solution absorbed. Saved beside the environment as the calculation summary.
    /// </summary>
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class CalculationParameters
    {
        public CalculationParameters()
        {
            Initialize();
        }

        private void Initialize()
        {
            ProgressState = CalculationProgressState.NotStarted;
            ControlState = CalculationControlState.None;
            UpdateProgressInterval = 250;
            CalculationTimes = new CalculationTimes();
            LightAbsorbedInterior = 1;
            LightAbsorbedExterior = 1;
        }

        private CalculationProgressState _ProgressState;
        private CalculationControlState _ControlState;
        [DataMember] public CalculationProgressState ProgressState { get => _ProgressState; set { _ProgressState = value; OnStateChanged(); } }
        [DataMember] public CalculationControlState ControlState { get => _ControlState; set { _ControlState = value; OnStateChanged(); } }

        // A change of state changes what the commands may do; controls bound to them follow these events.
        public event EventHandler CalculateAllowedChanged, PauseResumeAllowedChanged, NextCalculationStepAllowedChanged, CancelAllowedChanged, RaytraceAllowedChanged, ChangeSettingsAllowedChanged;

        private void OnStateChanged()
        {
            foreach (var handler in new[] { CalculateAllowedChanged, PauseResumeAllowedChanged, NextCalculationStepAllowedChanged, CancelAllowedChanged, RaytraceAllowedChanged, ChangeSettingsAllowedChanged })
                handler?.Invoke(this, EventArgs.Empty);
        }

        // What the viewer's commands may do in the current state.
        private bool Running => ControlState == CalculationControlState.InProgress || ControlState == CalculationControlState.Paused;
        public bool CalculateAllowed => !Running;
        public bool PauseResumeAllowed => Running;
        public bool NextCalculationStepAllowed => ControlState == CalculationControlState.Paused;
        public bool CancelAllowed => Running;
        public bool RaytraceAllowed => ProgressState == CalculationProgressState.Complete;
        public bool ChangeSettingsAllowed => !Running;

        public bool CalculationCanceled { get; set; }
        public bool CalcPointsCanceled { get; set; }

        [DataMember] public int CalcPointsCount { get; set; }
        [DataMember] public int CalcValuesCount { get; set; }
        [DataMember] public int CalcValuesCalculated { get; set; }

        /// <summary>
        /// Time since the calculation started.
        /// </summary>
        public TimeSpan Duration { get; set; }

        /// <summary>
        /// Milliseconds between progress polls.
        /// </summary>
        public double UpdateProgressInterval { get; set; }

        [DataMember] public CalculationTimes CalculationTimes { get; set; }

        /// <summary>
        /// Share of the emitted light absorbed inside and outside, 0 to 1.
        /// </summary>
        [DataMember] public double LightAbsorbedInterior { get; set; }
        [DataMember] public double LightAbsorbedExterior { get; set; }

        [DataMember] public bool RadiosityStoppedBeforeCompletion { get; set; }
        [DataMember] public bool CalcPointsStoppedBeforeCompletion { get; set; }
        [DataMember] public int RadiosityStepCount { get; set; }
        [DataMember] public int AdaptiveSubdivisionCount { get; set; }

        public override string ToString() => "";

        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            Initialize();
        }
    }

    /// <summary>
    /// How long each phase of a calculation took.
    /// </summary>
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class CalculationTimes
    {
        [DataMember] public TimeSpan Radiosity { get; set; }
        [DataMember] public TimeSpan CalcPoints { get; set; }

        public string Total => (Radiosity + CalcPoints).ToString(@"hh\:mm\:ss");

        public override string ToString() => Total;
    }
}
