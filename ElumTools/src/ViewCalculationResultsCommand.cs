using Valrefen.Revit;

namespace ElumTools;

/// <summary>
/// Hides the results visible in the active view, or shows the enabled ones when none is visible.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class ViewCalculationResultsCommand : ElumToolsProjectCommand
{
    public override Result Execute() =>
        RevitTransactionWrapper.InvokeTransaction(SafeDoc, () => ViewResults.ToggleViewResults(SafeActiveView), "Toggle Results", "Could not toggle results.") ? Result.Succeeded : Result.Cancelled;
}

/// <summary>
/// Toggles the results of one picked calculation points instance in the active view.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class ToggleResultsSelectCommand : ElumToolsProjectCommand
{
    public override Result Execute()
    {
        var instance = SafeUIDoc.SelectCalcPointDefinitionInstance();
        if (instance is null) return Result.Cancelled;
        ViewResults.ToggleSelectedResults(SafeActiveView, new[] { instance });
        return Result.Succeeded;
    }
}

/// <summary>
/// Removes the saved results display of the active view and shows every result that applies to it.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class ViewCalculationResultsDefaultCommand : ElumToolsProjectCommand
{
    public override Result Execute() =>
        RevitTransactionWrapper.InvokeTransaction(SafeDoc, () => ViewResults.ResetResults(SafeActiveView), "Show All Results", "Could not show results.") ? Result.Succeeded : Result.Cancelled;
}

[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class PointsModeCommand : ElumToolsProjectCommand
{
    public override Result Execute()
    {
        ViewWrapper.Create(SafeActiveView).SpatialMapMode = false;
        SafeActiveView.UpdateModeOrMetric();
        return Result.Succeeded;
    }
}

[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class SpatialMapModeCommand : ElumToolsProjectCommand
{
    public override Result Execute()
    {
        ViewWrapper.Create(SafeActiveView).SpatialMapMode = true;
        SafeActiveView.UpdateModeOrMetric();
        return Result.Succeeded;
    }
}
