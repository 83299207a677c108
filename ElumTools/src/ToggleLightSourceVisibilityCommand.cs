/*
 * Shows or hides the lighting fixture source category in the active command view, flipping its
 * current state inside one named transaction. The view is refreshed only when the transaction
 * reports success; otherwise the command returns Cancelled.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools
{
    [Transaction(TransactionMode.Manual), SupportedOSPlatform("windows")]
    public class ToggleLightSourceVisibilityCommand : ElumToolsProjectUnlicensedCommand
    {
        public override Result Execute()
        {
            if (Doc == null || UIDoc == null)
            {
                RevitMessages.NullReferenceDetected("Document or UIDocument");
                return Result.Failed;
            }

            var commandSucceed = RevitTransactionWrapper.InvokeTransaction(Doc, () => ToggleLightSourceVisibility(ActiveCommandView),
                "Toggle Light Source Visibility", "Could not toggle light source visibility.");
            if (!commandSucceed)
                return Result.Cancelled;
            UIDoc.RefreshActiveView();
            return Result.Succeeded;
        }

        private void ToggleLightSourceVisibility(View view)
        {
            // Unlike the calculation points toggle, nothing checks whether a parent category is
            // visible: the built-in category is flipped directly.
            var category = view.Document.Settings.Categories.get_Item(BuiltInCategory.OST_LightingFixtureSource);

            view.ToggleCategoryVisibility(category);
        }
    }
}
