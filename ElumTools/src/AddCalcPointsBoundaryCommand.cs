using Valrefen.Core;
using Valrefen.Revit;

namespace ElumTools;

/// <summary>
/// The external command allowing to add elements which are used to
/// generate calculation points. This command is the child class of
/// <see cref="AddCalcPointsBoundariesBaseCommand"/> and several children
/// of this classes exist:
/// <see cref="AddCalcPointsRoomCommand"/>, <see cref="AddCalcPointsSpaceCommand"/>,
/// <see cref="AddCalcPointsRegionCommand"/>, <see cref="AddCalcPointsAreaCommand"/>.
/// This class here has as user selection mode the options for selecting
/// single elements.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class AddCalcPointsBoundaryCommand : AddCalcPointsBoundariesBaseCommand
{
    protected override IEnumerable<ElementInfo> SelectCalcPointsElements()
    {
        if (UIDoc == null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo>();
        }
        // This uses the same rule as the multi-select command: the selection wins, and otherwise
        // one element is picked interactively.
        var elements = BoundaryElement.Create(SelectedElements.Where(e => BoundaryElement.IsInstance(e)));
        if (elements.IsNullOrEmptyValrefen())
        {
            // A cancelled pick gives null, which WhereNotNullValrefen turns into an empty list.
            elements = new BoundaryElement[] { UIDoc.SelectBoundaryElement() }.WhereNotNullValrefen();
        }
        return elements?.Select(b => b.Element);
    }
}
