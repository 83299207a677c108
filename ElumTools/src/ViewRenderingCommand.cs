using System.Windows.Forms;
using Valrefen.Revit;

namespace ElumTools;

/// <summary>
/// Opens the saved rendering of a picked element's calculation in the active view's mode.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class ViewRenderingCommand : ElumToolsProjectCommand
{
    public override Result Execute() =>
        new CalculationManager(SafeDoc).ViewRendering(SafeUIDoc.SelectElementWithCalcPoints(), SafeActiveView.GetCalculationMode()) ? Result.Succeeded : Result.Cancelled;
}

/// <summary>
/// Lists the saved renderings; the form deletes those the user marks.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class RenderingManagerCommand : ElumToolsProjectAnyViewCommand
{
    public override Result Execute()
    {
        var manager = new CalculationManager(SafeDoc);
        using var form = new RenderingManagerForm(manager, manager.FindAllCalculationsWithRendering(), ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.RenderingManagerForm));
        return form.ShowDialog() == DialogResult.OK ? Result.Succeeded : Result.Cancelled;
    }
}

/// <summary>
/// Creates a schedule of calculation results; the form builds it and makes it the active view.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class CreateScheduleCommand : ElumToolsProjectAnyViewCommand
{
    public override Result Execute()
    {
        using var form = new ScheduleCreatorForm(SafeUIDoc, ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.CreateScheduleForm), new LightingResultsScheduleDefinition(default, default, default, default, default));
        return form.ShowDialog() == DialogResult.OK ? Result.Succeeded : Result.Cancelled;
    }
}
