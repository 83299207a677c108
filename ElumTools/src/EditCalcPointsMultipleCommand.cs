/*
 * Opens the calc point editor for several elements at once. It keeps only the selected elements
 * that pass CalcPointsInstanceFilter, and otherwise prompts the user to pick calc point elements.
 * All of them go to a single AddEditCalcPoints.Edit call, and only a true result counts as
 * success.
 */
using Valrefen.Core;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;
using Valrefen.Revit.SelectionFilters;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using static Valrefen.Core.MiscellaneousExtensions;

namespace ElumTools
{
    [SupportedOSPlatform("windows")]
    [Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    public class EditCalcPointsMultipleCommand : ElumToolsProjectCommand
    {
        public override Autodesk.Revit.UI.Result Execute()
        {
            if (UIApp is null || UIDoc is null)
            {
                RevitMessages.NullReferenceDetected("UI Application or UIDocument");
                return Autodesk.Revit.UI.Result.Failed;
            }
            var filter = new CalcPointsInstanceFilter();
            // Because of this filter, a selection with no calc point instances leads to the prompt
            // instead of cancelling; the query is deferred and is evaluated each time it is used.
            var selection = SelectedElements.Where(e => filter.AllowElement(e.Element));
            if (selection.IsNullOrEmptyValrefen())
            {
                var selectedElements = Valrefen.Revit.SelectionExtensions.SelectCalcPointsElements(UIDoc);
                // If the prompt returns null, the selection stays null and reaches the check below
                // together with the empty case.
                selection = selectedElements?.WhereNotNullValrefen().Select(e => new ElementInfo(e));
            }
            if (selection.IsNullOrEmptyValrefen())
                return Autodesk.Revit.UI.Result.Cancelled;

            // The whole selection is edited in one call, and a false result is reported as
            // Cancelled.
            if (AddEditCalcPoints.Edit(UIApp, selection, ElumToolsSettingsType.Calcpoints))
            {
                return Autodesk.Revit.UI.Result.Succeeded;
            }
            else
            {
                return Autodesk.Revit.UI.Result.Cancelled;
            }
        }
    }
}
