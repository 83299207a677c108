/*
 * Opens the layout assistant with the document, links, phase and calculation settings, and
 * succeeds only when Launch returns true. Its check first reads the active graphical view's
 * calculation mode and blocks annual daylight simulations; otherwise it shows the mode tooltip and
 * lets the command go on.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Revit;
using System.Runtime.Versioning;
namespace ElumTools;
/// <summary>
/// Command for opening layout assistant.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class LayoutAssistantCommand : CalculateBaseCommand
{
    protected override Result ExecuteCalculation()
    {
        LayoutAssistant layoutAssistant = new(Doc, UIDoc, Links, Phase, ApplicationData.Settings.Calculation);
        return layoutAssistant.Launch() ? Result.Succeeded : Result.Failed;
    }
    protected override bool ValidateCalculationMode()
    {
        View view = RevitExtensions.ActiveGraphicalView(Doc);
        CalculationMode calculationMode = view.GetCalculationMode();
        // All three conditions must hold to block, so daylighting mode with annual daylight
        // switched off still passes.
        if (calculationMode == CalculationMode.Daylighting && ProjectSettings.Daylighting.DaylightEnabled && ProjectSettings.Daylighting.AnnualDaylightEnabled)
        {
            Tooltips.LayoutAssistantNotApplicableAnnualDaylightSimulation();
            return false;
        }
        // Shown only on the allowed path, after the annual daylight case has returned false.
        Tooltips.CalculationMode(calculationMode, view.GetLightComponent(), ProjectSettings);
        return true;
    }
    protected override string? GetEnviornmentName(List<ElementInfo> boundaryElements) => "Layout Assistant";
    /// <summary>
    /// Tells the base command that an active graphical view is required, which
    /// ValidateCalculationMode reads.
    /// </summary>
    protected override bool RequiresActiveGraphicalView => true;
}
