using System.Drawing;
using System.Runtime.Serialization;
using Valrefen.Helios;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Only MaxConcurrentCalculations and ShowCompleted are data members, so only they persist; the
    /// static limits and sizes are fixed defaults that are never serialized.
    /// </summary>
    [DataContract]
    public class BatchCalculationConfiguration
    {
        /// <summary>
        /// Maximum number of concurrent calculations allowed
        /// </summary>
        [DataMember] public int MaxConcurrentCalculations { get; set; } = 4;

        /// <summary>
        /// Minimum number of concurrent calculations
        /// </summary>
        public static int MinConcurrentCalculations { get; private set; } = 1;

        /// <summary>
        /// Maximum allowed concurrent calculations (safety limit)
        /// </summary>
        public static int MaxAllowedConcurrentCalculations { get; private set; } = 20;

        /// <summary>
        /// Controls whether completed calculations are shown in the batch calculation grid.
        /// </summary>
        [DataMember] public bool ShowCompleted { get; set; } = true;

        // UI Sizing Defaults
        /// <summary>
        /// Default height for the batch calculation grid (in pixels)
        /// </summary>
        public static int DefaultGridHeight { get; private set; } = 400;

        /// <summary>
        /// Default size for the batch calculation form (width, height in pixels)
        /// </summary>
        public static Size DefaultFormSize { get; private set; } = new Size(1200, 500);

        /// <summary>
        /// Width for the "Open Calculation" button column
        /// </summary>
        public static int OpenCalculationButtonWidth { get; private set; } = 120;

        /// <summary>
        /// Width for the "Calculation State" column
        /// </summary>
        public static int CalculationStateColumnWidth { get; private set; } = 150;

        /// <summary>
        /// Width for the "Calculation Progress" column
        /// </summary>
        public static int CalculationProgressColumnWidth { get; private set; } = 120;

        /// <summary>
        /// Width for the "Start Calculations" button
        /// </summary>
        public static int CalculateButtonWidth { get; private set; } = 150;
        /// <summary>
        /// Fallback project name; the setter is private, so it is fixed for the process.
        /// </summary>
        public static string DefaultProjectName { get; private set; } = "Project 1";

        /// <summary>
        /// Each calculation state has a background and foreground pair; keep them matched so text
        /// stays readable on its row colour.
        /// </summary>
        public class StateColors
        {
            // Status Colors for Helios Calculation States
            public static Color CompleteWithoutExportBackground { get; private set; } = Color.LightCyan;
            /// <summary>
            /// Cyan marks a completed job whose results were not exported, which sets it apart from
            /// the green of a full completion.
            /// </summary>
            public static Color CompleteWithoutExportForeground { get; private set; } = Color.DarkCyan;
            public static Color CompleteBackground { get; private set; } = Color.LightGreen;
            public static Color CompleteForeground { get; private set; } = Color.DarkGreen;
            /// <summary>
            /// Failure uses a light red background with dark red text.
            /// </summary>
            public static Color FailedBackground { get; private set; } = Color.LightCoral;
            public static Color FailedForeground { get; private set; } = Color.DarkRed;
            /// <summary>
            /// In-progress rows use yellow with orange text, and ready rows use blue.
            /// </summary>
            public static Color InProgressBackground { get; private set; } = Color.LightYellow;
            public static Color InProgressForeground { get; private set; } = Color.DarkOrange;
            public static Color ReadyBackground { get; private set; } = Color.LightBlue;
            public static Color ReadyForeground { get; private set; } = Color.DarkBlue;
            /// <summary>
            /// White and black are the fallback for any state that has no colour of its own.
            /// </summary>
            public static Color DefaultBackground { get; private set; } = Color.White;
            public static Color DefaultForeground { get; private set; } = Color.Black;
        }
    }
}
