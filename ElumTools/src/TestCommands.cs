/*
 * Diagnostic commands that each pick or collect elements in the current document, then show the
 * result in a grid form or a task dialog. A pick that yields nothing returns Cancelled. One
 * command runs its change inside RevitTransactionWrapper and maps the wrapper's boolean to
 * Succeeded or Cancelled.
 */
using Valrefen.Revit;
using GridForm = Valrefen.UI.GridForm;

namespace ElumTools;

/// <summary>
/// Parses every luminaire instance with its light sources and lists them.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class LuminaireParserCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        // ToList runs the whole parse before the grid opens.
        new GridForm("Luminaires", SafeDoc.GetLuminaireFamilyInstancesWithLightSources().ToList()).ShowDialog();
        return Result.Succeeded;
    }
}

/// <summary>
/// Shows the picked luminaire instance in a grid; a null pick cancels.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class LuminaireInfoCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        var luminaire = SafeUIDoc.SelectLuminaireInstance();
        if (luminaire is null) return Result.Cancelled;
        new GridForm("Luminaire Info", new[] { luminaire }).ShowDialog();
        return Result.Succeeded;
    }
}

/// <summary>
/// Lists the light sources of a picked luminaire.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class LightSourceInfoCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        var luminaire = SafeUIDoc.SelectLuminaireInstance();
        if (luminaire is null) return Result.Cancelled;
        // If the lookup returns null, an empty list is shown instead of failing on FbxSources.
        new GridForm("Light Sources", SafeDoc.GetLuminaireFamilyInstancesWithLightSources(luminaire)?.FbxSources.ToList() ?? new()).ShowDialog();
        return Result.Succeeded;
    }
}

/// <summary>
/// Shows the daylight portal a picked window or door makes, if any.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class PortalViewerCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        // Create gets the identity transform and the document's material maps; a null result
        // cancels without opening the grid.
        var portal = DaylightPortal.Create(SafeUIDoc.SelectElement(), MaterialMap.GetMaterialMaps(SafeDoc), Transform.Identity, SafeDoc);
        if (portal is null) return Result.Cancelled;
        new GridForm("Daylight Portal", new[] { portal }).ShowDialog();
        return Result.Succeeded;
    }
}

/// <summary>
/// Lists picked boundary elements with the rooms they belong to.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class RoomAssociationCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        // Each pick becomes a pair of names; a boundary with no room shows a null room name.
        new GridForm("Room Association", SafeUIDoc.SelectBoundaryElements().Select(b => new { Boundary = b.Element.Element.Name, Room = b.Room?.Name }).ToList()).ShowDialog();
        return Result.Succeeded;
    }
}

/// <summary>
/// Walks the active 3D view through the test export context.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class CustomExporterTestCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        // Only a 3D view can be exported here; any other active view cancels.
        if (ActiveCommandView is not View3D view) return Result.Cancelled;
        var context = new TestViewExportContext(view);
        new CustomExporter(SafeDoc, context).Export(view);
        // The counts come from what the context gathered during Export, which has returned before
        // they are read.
        TaskDialog.Show("Custom Exporter Test", $"{context.GetElements().Count()} elements, {context.Surfaces.Count} surfaces");
        return Result.Succeeded;
    }
}

/// <summary>
/// Opens the calculation task manager's status form.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class CalculationStatusCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        ElumToolsCalculationManager.TaskManager.ShowForm();
        return Result.Succeeded;
    }
}

/// <summary>
/// Posts Revit's Filled Region command, as the projected points command does.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class PostCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        // Revit runs a posted command only after this command returns, so Succeeded here means the
        // post was made, not that a region was drawn.
        UIApp.PostCommand(RevitCommandId.LookupPostableCommandId(PostableCommand.FilledRegion));
        return Result.Succeeded;
    }
}

/// <summary>
/// Projects a picked calculation points definition onto its level-hosted geometry again.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class ProjectCalcPointDefinitionCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        var instance = SafeUIDoc.SelectCalcPointDefinitionInstance();
        if (instance is null) return Result.Cancelled;
        // The wrapper's boolean sets the result: true gives Succeeded and false gives Cancelled.
        return RevitTransactionWrapper.InvokeTransaction(SafeDoc, () => instance.UpdateCalcPointsLevelHostedGeometry(true, true, Enumerable.Empty<Solid>()),
            "Project Calculation Points", "Could not project calculation points.") ? Result.Succeeded : Result.Cancelled;
    }
}
