/*
 * Shared run of the line-based add commands: a subclass picks elements, and Execute drops nulls,
 * wraps them as LineElement and passes them to AddEditCalcPoints.Add, reporting Succeeded or
 * Cancelled.
 */
using Valrefen.Core;
using Valrefen.Revit;

namespace ElumTools;

/// <summary>
/// The base class for all commands which insert calculation point 
/// definitions for lines.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public abstract class AddCalcPointsLinesBaseCommand : ElumToolsProjectCommand
{
    public abstract IEnumerable<ElementInfo> SelectCalcPointsElements();

    public override Result Execute()
    {
        if (UIApp == null)
        {
            RevitMessages.NullReferenceDetected("UI Application");
            return Result.Failed;
        }

        CalcPointMasker.MaskCateorgyElementIds = null;

        var elements = SelectCalcPointsElements()
                      .EmptyIfNullValrefen()
                      .WhereNotNullValrefen();
        // Unlike the boundary base, elements are not pre-filtered here; LineElement.Create gets
        // every non-null element.
        var lines = LineElement.Create(elements);

        return AddEditCalcPoints.Add(UIApp, lines, ElumToolsSettingsType.CalcPoints)
                   ? Result.Succeeded
                   : Result.Cancelled;
    }
}
