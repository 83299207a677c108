/*
 * Switches the active graphical view's calculation mode among general use, daylighting, emergency
 * and horticulture, with one command class per mode. Execute resolves the view from the document
 * or UI document and writes the subclass's Mode. The mode or metric display is refreshed only
 * after a successful write. A refused write is taken as a view-template lock, shown as a tooltip,
 * and returned as Cancelled.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;

namespace ElumTools
{
    [Transaction(TransactionMode.Manual), SupportedOSPlatform("windows")]
    public abstract class ChangeModeCommand : ElumToolsProjectCommand
    {
        public override Result Execute()
        {
            if (Doc == null || UIDoc == null)
            {
                RevitMessages.NullReferenceDetected("Document or UIDocument");
                return Result.Failed;
            }

            var view = Doc.ActiveGraphicalViewDocOrUIDoc(UIDoc);
            if (view == null)
                return Result.Cancelled;

            var setResult = view.SetCalculationMode(Mode);
            if (setResult)
            {
                view.UpdateModeOrMetric();
                return Result.Succeeded;
            }
            // Cancelled rather than Failed, so a locked setting is reported as a normal outcome
            // and not as an error.
            Tooltips.ModeLockedbyViewTemplate();
            return Result.Cancelled;
        }

        public abstract CalculationMode Mode { get; }
    }
    [Transaction(TransactionMode.Manual)]
    public class GeneralUseModeCommand : ChangeModeCommand
    {
        /// <summary>
        /// General use maps to the Default member of CalculationMode.
        /// </summary>
        public override CalculationMode Mode => CalculationMode.Default;
    }
    [Transaction(TransactionMode.Manual)]
    public class DaylightingModeCommand : ChangeModeCommand
    {
        public override CalculationMode Mode => CalculationMode.Daylighting;
    }
    [Transaction(TransactionMode.Manual)]
    public class EmergencyModeCommand : ChangeModeCommand
    {
        public override CalculationMode Mode => CalculationMode.Emergency;
    }
    [Transaction(TransactionMode.Manual)]
    public class HorticultureModeCommand : ChangeModeCommand
    {
        public override CalculationMode Mode => CalculationMode.Horticulture;
    }
}
