using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;
using static Valrefen.Core.Reflection;
using Valrefen.Revit;
using static Valrefen.Revit.SelectionExtensions;

namespace ElumTools;

/// <summary>
/// The external command allowing to add the corresponding calculation
/// point, based on topography elements. The command allows to add calcualtion points
/// on topography elements that are situated on the activ document.
/// </summary>
/// <remarks>
/// WHenever possible, use an external event for interaction with Revit.
/// </remarks>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class AddCalcPointsTopographyCommand : ElumToolsProjectCommand
{
    public override Result Execute()
    {
        if (UIApp == null)
        {
            RevitMessages.NullReferenceDetected("UI Application");
            return Result.Failed;
        }
        if (UIDoc == null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Result.Failed;
        }
        // As with stairs, a selected element without a category would throw here.
        var topoElements = SelectedElements.Where(e => e.Element.Category.Id.Value == (long)BuiltInCategory.OST_Topography);
        if (topoElements.IsNullOrEmptyValrefen())
        {
            // Only elements in the active document are offered, because no linked models are
            // passed to the selection.
            topoElements = UIDoc.SelectCategoryElements(BuiltInCategory.OST_Topography, "Select one or more topography elements...").EmptyIfNullValrefen().WhereNotNullValrefen();
        }
        CalcPointProjector.HitElementIds = null;
        if (AddEditCalcPoints.ProjectOntoTop(UIApp, topoElements, false, ElumToolsSettingsType.CalcPointsTopography))
            return Result.Succeeded;
        else
            return Result.Cancelled;
    }
}
