using Autodesk.Revit.UI;

namespace Valrefen.Revit;

/// <summary>
/// What the batch calculations manager ended with: the groups to calculate, or a finish with
/// none, or a cancel.
/// </summary>
public class BoundarySelectionResult
{
    BoundarySelectionResult(Result dialogResult, List<RoomGroup> roomGroups)
    {
        DialogResult = dialogResult;
        RoomGroups = roomGroups;
    }

    public Result DialogResult { get; }

    public List<RoomGroup> RoomGroups { get; }

    public static BoundarySelectionResult GetCalculationResult(List<RoomGroup> roomGroups) => new BoundarySelectionResult(Result.Succeeded, roomGroups);

    public static BoundarySelectionResult GetOkResult() => new BoundarySelectionResult(Result.Succeeded, new List<RoomGroup>());

    public static BoundarySelectionResult GetCancelationResult() => new BoundarySelectionResult(Result.Cancelled, new List<RoomGroup>());
}
