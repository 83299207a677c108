/*
 * Toggles, in the active command view, the visibility of the Generic Models subcategory named
 * ElumTools Calculation Points. Execute runs the toggle inside one transaction and refreshes the
 * active view only when the transaction reports success; otherwise it cancels. When the Generic
 * Models category itself is hidden in the view, the toggle only shows a tooltip. When no
 * subcategory has that name, it does nothing.
 */
using System.Linq;
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools
{
    [Transaction(TransactionMode.Manual), SupportedOSPlatform("windows")]
    public class ToggleCalcPointsFamilyVisibilityCommand : ElumToolsProjectUnlicensedCommand
    {
        const string CalcPointsCategoryName = "ElumTools Calculation Points";
        const string ResultsCategoryName = "ElumTools Results";

        public override Result Execute()
        {
            if (Doc == null || UIDoc == null)
            {
                RevitMessages.NullReferenceDetected("Document or UIDocument");
                return Result.Failed;
            }

            var commandSucceed = RevitTransactionWrapper.InvokeTransaction(Doc, () => ToggleCalcPointFamilyVisibility(ActiveCommandView),
                "Toggle Light Source Visibility", "Could not toggle light source visibility.");
            if (!commandSucceed)
                return Result.Cancelled;
            UIDoc.RefreshActiveView();
            return Result.Succeeded;
        }

        private void ToggleCalcPointFamilyVisibility(View view)
        {
            var elumtoolsCategory = view.Document.Settings.Categories.get_Item(BuiltInCategory.OST_GenericModel);
            // Toggling a subcategory while its parent category is hidden would show no change, so
            // the user gets a tooltip instead.
            if (!elumtoolsCategory.get_Visible(view))
            {
                Tooltips.CommandNotApplicableWithCategoryHidden(view.Document.Settings.Categories.get_Item(BuiltInCategory.OST_GenericModel));
                return;
            }
            var categories = view.Document.Settings.Categories.get_Item(BuiltInCategory.OST_GenericModel).SubCategories.Cast<Category>();
            Category? calcPointsCategory = null;
            // The name comparison is exact and case-sensitive, and a null name compares as empty.
            // If several subcategories match, the last one wins.
            foreach (var category in categories)
            {
                if (category != null)
                {
                    if ((category.Name ?? "") == CalcPointsCategoryName)
                        calcPointsCategory = category;
                    else
                        continue;
                }
            }
            // Flips the subcategory's current visibility in this view, once per command run.
            if (calcPointsCategory != null) view.ToggleCategoryVisibility(calcPointsCategory);
        }
    }
}
