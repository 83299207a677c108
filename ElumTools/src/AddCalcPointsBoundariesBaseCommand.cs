/*
 * Shared run of the boundary-based add commands: a subclass supplies the picked elements, and
 * Execute cleans that list, keeps those BoundaryElement accepts and hands them to
 * AddEditCalcPoints.Add.
 */
using Valrefen.Core;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools;

/// <summary>
///     Internal base class for creating <see cref="AddCalcPointsRoomCommand" />,
///     <see cref="AddCalcPointsSpaceCommand" />,
///     <see cref="AddCalcPointsRegionCommand" /> and
///     <see cref="AddCalcPointsAreaCommand" />.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public abstract class AddCalcPointsBoundariesBaseCommand : ElumToolsProjectCommand
{
    /// <summary>
    /// May return null or contain null entries; Execute removes both before use.
    /// </summary>
    protected abstract IEnumerable<ElementInfo> SelectCalcPointsElements();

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
                      .WhereNotNullValrefen()
                      .ToList();
        // Elements that BoundaryElement.IsInstance rejects are dropped silently, so a pick with no
        // usable element still reaches Add with an empty list.
        var boundaries = BoundaryElement
           .Create(elements.Where(e => BoundaryElement.IsInstance(e)))
           .ToList();

        // A false result from Add is reported as Cancelled, not Failed.
        return AddEditCalcPoints.Add(UIApp, boundaries, ElumToolsSettingsType.CalcPoints)
                   ? Result.Succeeded
                   : Result.Cancelled;
    }
}
