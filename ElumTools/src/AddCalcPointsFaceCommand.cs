/*
 * Lets the user place face-hosted calc point family instances and then opens the calc points
 * editor for the elements added during that placement. Execute loads the symbol, and
 * PlaceNewInstances runs Revit's interactive placement while DocumentChanged collects every added
 * element id into ElementIds. Those ids are turned into definition instances for
 * AddEditCalcPoints.AddOrEdit. GetPlacementMode picks the face placement type from the settings.
 */
using Autodesk.Revit.DB.Events;
using Autodesk.Revit.Exceptions;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Core.Obsolete.CalcPoints;
using static Valrefen.Core.Reflection;
using Valrefen.Revit;
using PromptForFamilyInstancePlacementOptions = Autodesk.Revit.UI.PromptForFamilyInstancePlacementOptions;
using Transaction = Autodesk.Revit.DB.Transaction;

namespace ElumTools;

/// <summary>
/// The command allowing to add calc points based on faces. The user
/// selects a face and a window opens allowing to enter calc points generation
/// information for the selected face.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class AddCalcPointsFaceCommand : ElumToolsProjectCommand
{
    /// <summary>
    /// Filled by DocumentChanged during placement and rebuilt empty at the start of each
    /// PlaceNewInstances call.
    /// </summary>
    private List<ElementId> ElementIds;

    public override Result Execute()
    {
        if (Doc is not Document || UIApp is not UIApplication)
        {
            RevitMessages.NullReferenceDetected("Document or UI Application");
            return Result.Failed;
        }

        CalcPointMasker.MaskCateorgyElementIds = null;
        // A null symbol ends the command as Failed before any placement prompt is shown.
        var symbol = Doc.GetOrLoadCalcPointsSymbol(CalcPointsFamilyKind.FaceHostedMain);
        if (symbol is null) return Result.Failed;

        PlaceNewInstances(symbol);
        var definitionInstances = AddEditCalcPoints.InitializeInstances(ElementIds, Doc);
        // Unlike the boundary commands, a false result here returns Failed rather than Cancelled.
        if (AddEditCalcPoints.AddOrEdit(UIApp, false, definitionInstances, ElumToolsSettingsType.CalcPointsFace)) return Result.Succeeded;
        else return Result.Failed;
    }

    private void PlaceNewInstances(FamilySymbol symbol)
    {
        ElementIds = new List<ElementId>();
        // Subscribed only around the prompt, so only ids added while placing are recorded.
        App.DocumentChanged += DocumentChanged;
        var options = GetPlacementMode();
        try
        {
            // Ending placement with Escape raises OperationCanceledException; it is caught so the
            // ids placed so far are still used.
            UIDoc.PromptForFamilyInstancePlacement(symbol, options);
        }
        catch (Autodesk.Revit.Exceptions.OperationCanceledException)
        {
        }
        App.DocumentChanged -= DocumentChanged;
    }

    private void DocumentChanged(object sender, DocumentChangedEventArgs e)
    {
        ElementIds.AddRange(e.GetAddedElementIds());
    }

    private bool ApplyCalcPoints(IEnumerable<ElementId> ids, PlanarCalcPointGrid entity)
    {
        return RevitTransactionWrapper.InvokeTransaction(Doc, () => ApplyCalcPointsInternal(ids, entity), "Add planar face calc points.", "Could not apply calc points definition to calc points instances.");
    }

    private void ApplyCalcPointsInternal(IEnumerable<ElementId> ids, PlanarCalcPointGrid entity)
    {
    }

    private PromptForFamilyInstancePlacementOptions GetPlacementMode()
    {
        var result = new PromptForFamilyInstancePlacementOptions();
        // Ask shows a prompt whose options replace the default object; a mode matching no case
        // keeps the default options with no face placement type set.
        var mode = ApplicationData.Settings.Calculation.CalcPoints.PlanarFacePointsPlacementMode;
        switch (mode)
        {
            case CalcPointsSettings.FaceBasedPlacementMode.Ask:
                result = RevitMessages.PromptUserForPlacementOption();
                break;

            case CalcPointsSettings.FaceBasedPlacementMode.Wall:
                result.FaceBasedPlacementType = FaceBasedPlacementType.PlaceOnVerticalFace;
                break;

            case CalcPointsSettings.FaceBasedPlacementMode.Stacked:
                result.FaceBasedPlacementType = FaceBasedPlacementType.PlaceOnFace;
                break;
        }
        return result;
    }
}
