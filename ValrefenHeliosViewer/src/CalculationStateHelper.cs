/*
 * Turns Helios progress, task and control enum values into display text with switch expressions.
 * Any value that has no case maps to "Unknown". It also reads the current progress comment from a
 * HeliosStandalone instance and returns an empty string when there is no instance or the call
 * throws.
 */
using System;
using System.Linq;
using Valrefen.Helios;

namespace Valrefen.HeliosViewer
{
    public class CalculationStateHelper
    {
        public static string GetFriendlyStateName(CalculationProgressState state)
        {
            // Undefined values, such as an integer cast to the enum, reach the discard arm and
            // show "Unknown".
            return state switch
            {
                CalculationProgressState.NotStarted => "Ready",
                CalculationProgressState.WaitingForUserInteraction => "Waiting",
                CalculationProgressState.EnvironmentUpgrading => "Upgrading Environment",
                CalculationProgressState.EnvironmentLoading => "Loading Environment",
                CalculationProgressState.EnvironmentLoaded => "Environment Loaded",
                CalculationProgressState.CalcPointsLoading => "Loading Calc Points",
                CalculationProgressState.CalcPointsLoaded => "Calc Points Loaded",
                CalculationProgressState.InitializingCalculation => "Initializing",
                CalculationProgressState.DirectSunlight => "Direct Sunlight",
                CalculationProgressState.DirectElectric => "Direct Electric",
                CalculationProgressState.DirectSkylight => "Direct Skylight",
                CalculationProgressState.RadiosityExterior => "Radiosity Exterior",
                CalculationProgressState.DaylightTransition => "Daylight Transition",
                CalculationProgressState.RadiosityElectric => "Radiosity Electric",
                CalculationProgressState.RadiosityInterior => "Radiosity Interior",
                CalculationProgressState.CalcPointsCalculating => "Calculating Points",
                CalculationProgressState.CalcPointsUpdating => "Updating Points",
                CalculationProgressState.CalcPointSaving => "Saving Points",
                CalculationProgressState.CalcPointSaved => "Points Saved",
                CalculationProgressState.Complete => "Complete",
                _ => "Unknown",
            };
        }

        /// <summary>
        /// None reads "Not Started" here, while NotStarted in the progress mapping reads "Ready".
        /// The idle case therefore shows different text depending on which mapping a caller uses.
        /// </summary>
        public static string GetFriendlyStatusName(CalculationTaskStatus status)
        {
            return status switch
            {
                CalculationTaskStatus.None => "Not Started",
                CalculationTaskStatus.Started => "In Progress",
                CalculationTaskStatus.Completed => "Completed",
                CalculationTaskStatus.CompletedWithoutExport => "Completed without export",
                CalculationTaskStatus.Stopped => "Stopped",
                CalculationTaskStatus.Closed => "Closed",
                _ => "Unknown",
            };
        }

        /// <summary>
        /// Final is shown as "Closed" and Complete as "Completed", which matches the text of the
        /// corresponding task statuses.
        /// </summary>
        public static string GetFriendlyCalculationState(CalculationControlState status)
        {
            return status switch
            {
                CalculationControlState.None => "Not Started",
                CalculationControlState.InProgress => "In Progress",
                CalculationControlState.Paused => "Paused",
                CalculationControlState.Complete => "Completed",
                CalculationControlState.CompleteWithoutExport => "Completed without export",
                CalculationControlState.Final => "Closed",
                CalculationControlState.Canceled => "Canceled",
                _ => "Unknown",
            };
        }

        /// <summary>
        ///     Get detailed progress information from HeliosStandalone
        /// </summary>
        /// <param name="helios">HeliosStandalone instance</param>
        /// <returns>Formatted progress string</returns>
        public static string GetEnhancedProgressInfoFromHelios(HeliosStandalone? helios)
        {
            // A null instance and a failed read both give "", so callers cannot tell them apart.
            if (helios == null)
                return "";

            try
            {
                // The ref arguments must be definitely assigned before the call. Only the comment
                // is used afterwards; the percentage and elapsed minutes are discarded.
                double percentProgress = 0,
                    elapsedTimeInMinutes =
                        0;
                var comment = "";
                // Any exception from GetProgress is caught, and the method then falls through to
                // the empty-string return.
                helios.GetProgress(ref percentProgress, ref elapsedTimeInMinutes, ref comment);

                // Return just the comment, which carries the detailed progress info
                return comment;
            }
            catch (Exception)
            {
            }

            return "";
        }
    }
}
