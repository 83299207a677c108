/*
 * Sets which calculation-point metric the active graphical view displays, with one small command
 * class per metric. Each subclass returns a fixed Metric value, and the shared Execute writes it
 * to the view. The view's mode or metric display is refreshed only when the write reports success.
 * A false result is treated as a view-template lock: a tooltip explains it and the command returns
 * Cancelled. Unlike the mode and light-component commands, only the document is checked, and the
 * view comes from Doc.ActiveGraphicalView without the UI document.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Revit;
using System.Runtime.Versioning;

namespace ElumTools
{
    [Transaction(TransactionMode.Manual), SupportedOSPlatform("windows")]
    public abstract class ChangeMetricCommand : ElumToolsProjectCommand
    {
        public override Result Execute()
        {
            // A missing document is reported as a failure, whereas a missing view only cancels.
            if (Doc == null)
            {
                RevitMessages.NullReferenceDetected("Document");
                return Result.Failed;
            }

            var view = Doc.ActiveGraphicalView();
            if (view == null)
                return Result.Cancelled;

            var setResult = view.SetCalcPointsMetric(Metric);
            if (setResult)
            {
                view.UpdateModeOrMetric();
                return Result.Succeeded;
            }
            Tooltips.MetricLockedbyViewTemplate();
            return Result.Cancelled;
        }

        /// <summary>
        /// Each concrete command pins this to one member of Metric, so supporting another metric
        /// means adding a subclass that overrides it.
        /// </summary>
        public abstract Metric Metric { get; }
    }
    [Transaction(TransactionMode.Manual)]
    public class ChangeMetricIlluminanceCommand : ChangeMetricCommand
    {
        public override Metric Metric => Metric.Illuminance;
    }
    [Transaction(TransactionMode.Manual)]
    public class ChangeMetricExitanceCommand : ChangeMetricCommand
    {
        public override Metric Metric => Metric.Exitance;
    }
    [Transaction(TransactionMode.Manual)]
    public class ChangeMetricDaylightFactorCommand : ChangeMetricCommand
    {
        public override Metric Metric => Metric.DaylightFactor;
    }
    [Transaction(TransactionMode.Manual)]
    public class ChangeMetricLuminanceDiffuseCommand : ChangeMetricCommand
    {
        public override Metric Metric => Metric.LuminanceDiffuse;
    }
    [Transaction(TransactionMode.Manual)]
    public class ChangeMetricUnifiedGlareRatingCommand : ChangeMetricCommand
    {
        public override Metric Metric => Metric.UnifiedGlareRating;
    }

    [Transaction(TransactionMode.Manual)]
    public class ChangeMetricCylindricalIlluminanceCommand : ChangeMetricCommand
    {
        public override Metric Metric => Metric.CylindricalIlluminance;
    }

    [Transaction(TransactionMode.Manual)]
    public class ChangeMetricCylindricalIlluminanceToIlluminanceCommand : ChangeMetricCommand
    {
        public override Metric Metric => Metric.CylindricalIlluminanceToIlluminance;
    }

    [Transaction(TransactionMode.Manual)]
    public class ChangeMetricPhotosyntheticPhotonFluxDensityCommand : ChangeMetricCommand
    {
        public override Metric Metric => Metric.PhotosyntheticPhotonFluxDensity;
    }
}
