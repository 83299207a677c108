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
/// elements which are parametrically modelled.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class AddCalcPointsBoundariesCommand : AddCalcPointsBoundariesBaseCommand
{
    protected override IEnumerable<ElementInfo> SelectCalcPointsElements()
    {
        if (UIDoc == null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo>();
        }
        // Elements already selected have priority, and the user is prompted only when none of them
        // is a boundary.
        var elements = BoundaryElement.Create(SelectedElements.Where(e=>BoundaryElement.IsInstance(e)));
        if (elements.IsNullOrEmptyValrefen()) {
            elements = UIDoc.SelectBoundaryElements().EmptyIfNullValrefen();
        }
        // The null-conditional covers a creator that returns null, and the result then falls back
        // to empty in Execute.
        return elements?.Select(b => b.Element);
    }
}
