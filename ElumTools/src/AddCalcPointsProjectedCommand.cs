/*
 * Chooses between three sources for projected calc points. Selected filled regions become
 * boundaries for AddEditCalcPoints.Project, and any other selection is projected onto its top
 * through ProjectOntoTop. With no selection, the user picks a mode. Each path maps a true result
 * to Succeeded and anything else to Cancelled.
 */
using Valrefen.Core;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using static Valrefen.Core.Reflection;
using Valrefen.Revit;

namespace ElumTools;

/// <summary>
/// The external command allowing to add projected calculation points for
/// irregular surfaces. The calculation points are defined by filled regions
/// or projected onto the top of the selected elements.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class AddCalcPointsProjectedCommand : ElumToolsProjectCommand
{
    public override Result Execute()
    {
        if (UIApp == null || UIDoc == null)
        {
            RevitMessages.NullReferenceDetected("UI Application or UIDocument");
            return Result.Failed;
        }

        // Reset before any of the paths runs.
        CalcPointProjector.HitElementIds = null;
        // Filled regions take priority: if any are selected, the other selected elements are
        // ignored.
        var selectedRegions = SelectedElements.Where(e => e.Element is FilledRegion);
        if (!selectedRegions.IsNullOrEmptyValrefen())
        {
            var boundaries = BoundaryElement.Create(selectedRegions.ToList()!.WhereNotNullValrefen().EmptyIfNullValrefen().ToList()).ToList();
            if (AddEditCalcPoints.Project(UIApp, boundaries, null, false, ElumToolsSettingsType.CalcPointsProjected, true))
                return Result.Succeeded;
            else
                return Result.Cancelled;
        }

        else if (!SelectedElements.IsNullOrEmptyValrefen())
        {
            // Reached only when the selection is not empty but holds no filled region.
            if (AddEditCalcPoints.ProjectOntoTop(UIApp, SelectedElements, false, ElumToolsSettingsType.CalcPointsProjected))
                return Result.Succeeded;
            else
                return Result.Cancelled;
        }

        else
        {
            // Modes 1 to 3 are handled below; any other value ends the command as Cancelled.
            var mode = RevitMessages.ProjectedCalcPointsMode();
            switch (mode)
            {
                case 1:
                    var projectionRegionElements = UIDoc.SelectFilledRegions().EmptyIfNullValrefen().WhereNotNullValrefen().Select(x => new ElementInfo(x)).ToList();
                    var projectionBoundaries = BoundaryElement.Create(projectionRegionElements.ToList().WhereNotNullValrefen().EmptyIfNullValrefen().ToList()).ToList();
                    if (AddEditCalcPoints.Project(UIApp, projectionBoundaries, null, false, ElumToolsSettingsType.CalcPointsProjected, true))
                        return Result.Succeeded;
                    else
                        return Result.Cancelled;

                case 2:
                    // The posted FilledRegion command only starts after this Execute returns, so
                    // this command ends as Cancelled after setting CommandWaitingForRegion to 2.
                    var command = RevitCommandId.LookupPostableCommandId(PostableCommand.FilledRegion);
                    UIApp.PostCommand(command);
                    ElumToolsApplication.CommandWaitingForRegion = 2;
                    return Result.Cancelled;

                case 3:
                    var additionCalcPoints = UIDoc.SelectProjectedCalcPointElements().EmptyIfNullValrefen().WhereNotNullValrefen();
                    // An empty pick returns Cancelled without calling ProjectOntoTop.
                    if (!additionCalcPoints.IsNullOrEmptyValrefen() && AddEditCalcPoints.ProjectOntoTop(UIApp, additionCalcPoints, false, ElumToolsSettingsType.CalcPointsProjected))
                        return Result.Succeeded;
                    else
                        return Result.Cancelled;
            }
            return Result.Cancelled;
        }
    }
}
