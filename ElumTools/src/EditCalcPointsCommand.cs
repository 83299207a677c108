/*
 * Opens the calc point editor for the currently selected elements, or, when nothing is selected,
 * for one element the user picks that has calc points. The command returns Succeeded only when
 * AddEditCalcPoints.Edit reports true.
 */
using Valrefen.Core;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using static Valrefen.Core.MiscellaneousExtensions;

namespace ElumTools
{
    [SupportedOSPlatform("windows")]
    [Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    public class EditCalcPointsCommand : ElumToolsProjectCommand
    {
        public override Autodesk.Revit.UI.Result Execute()
        {
            if (UIApp is null || UIDoc is null)
            {
                RevitMessages.NullReferenceDetected("UI Application or UIDocument");
                return Autodesk.Revit.UI.Result.Failed;
            }
            var selectedElements = SelectedElements;

            if (selectedElements.IsNullOrEmptyValrefen())
                selectedElements = new[] { SelectionExtensions.SelectElementWithCalcPoints(UIDoc) }.WhereNotNullValrefen().Select(e => new ElementInfo(e)).ToList();
            if (selectedElements.IsNullOrEmptyValrefen())
                return Autodesk.Revit.UI.Result.Cancelled;

            // This static property is reset to null before editing so nothing left in it by an
            // earlier run carries over.
            CalcPointProjector.HitElementIds = null;

            // A false result from Edit is reported as Cancelled, not Failed.
            if (AddEditCalcPoints.Edit(UIApp, selectedElements, ElumToolsSettingsType.Calcpoints))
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
