using Autodesk.Revit.DB.Architecture;
using Valrefen.Core;
using static Valrefen.Core.Reflection;
using Valrefen.Revit;
using static Valrefen.Revit.SelectionExtensions;

namespace ElumTools;

/// <summary>
/// The external command allowing to add the corresponding calculation
/// point, based on stairs. The command allows to add calcualtion points
/// for stairs on stairs that are situated on the activ document or in
/// a linked model.
/// </summary>
/// <remarks>
/// Whenever possible, use an external event for interaction with Revit.
/// </remarks>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class AddCalcPointsStairsCommand : ElumToolsProjectCommand
{
    public override Result Execute()
    {
        if (UIApp == null)
        {
            RevitMessages.NullReferenceDetected("UI Application");
            return Result.Failed;
        }
        if (UIDoc is not UIDocument || Doc is not Document)
        {
            RevitMessages.NullReferenceDetected("Document");
            return Result.Failed;
        }

        // Any selected element without a category would throw here, because Category is read
        // without a null check.
        var stairElements = SelectedElements.Where(e => e.Element.Category.Id.Value == (long)BuiltInCategory.OST_Stairs);
        if (stairElements.IsNullOrEmptyValrefen())
        {
            // The pick is limited to stairs in the host model and in loaded linked models, so
            // stairs in links can also be chosen.
            var models = ApplicableModels(
                Doc.GetElementsOfCategory(BuiltInCategory.OST_Stairs).Where(e => e is Stairs),
                Doc.GetLoadedLinkedDoumentInfos()
                   .SelectMany(x => x.LinkDocument.GetElementsOfCategory(BuiltInCategory.OST_Stairs)));
            stairElements = UIDoc.SelectCategoryElements(BuiltInCategory.OST_Stairs, "Select one or more stair elements...", models).EmptyIfNullValrefen().WhereNotNullValrefen();
        }
        CalcPointProjector.HitElementIds = null;

        // The flag passed as true, unlike in the other projection commands, is used for stairs.
        if (AddEditCalcPoints.ProjectOntoTop(UIApp, stairElements, true, ElumToolsSettingsType.CalcPointsStairs))
            return Result.Succeeded;
        else
            return Result.Cancelled;
    }
}
