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
/// spaces.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class AddCalcPointsSpaceCommand : AddCalcPointsBoundariesBaseCommand
{
    protected override IEnumerable<ElementInfo> SelectCalcPointsElements()
    {
        if (UIDoc == null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo>();
        }
        else return new ElementInfo[] { new(UIDoc.SelectSpace()) }.WhereNotNullValrefen();
    }
}
