/*
 * Lets the user pick several 3D views in a dialog and calculates them in one run.
 * GetApplicable3DViews fills the dialog with wrapped non-template, non-perspective 3D views. On
 * both OK and Cancel, the chosen view ids and the isolate flag are stored per document through
 * SaveFormSettings. On OK with a selection, each wrapper gets its daylight function before the 3D
 * views go to CalculateViewExportContext.Calculate with the dialog's isolate choice.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;
using System.Runtime.Versioning;
using System.Windows.Forms;
using View = Autodesk.Revit.DB.View;
namespace ElumTools;
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class CalculateMultipleViewsCommand : CalculateBaseCommand
{
    protected override Result ExecuteCalculation()
    {
        ValrefenSettingsProviderInfo settingsProviderInfo = ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.SelectViewsForm);
        FilteredElementCollector fec = new FilteredElementCollector(Doc);
        fec.OfClass(typeof(View3D));
        using CalculateViewsForm calculateViewsForm = new CalculateViewsForm(settingsProviderInfo, GetApplicable3DViews());
        DialogResult result = calculateViewsForm.ShowDialog();
        if (result == DialogResult.OK)
        {
            SaveFormSettings(Doc, calculateViewsForm);
            // OK with nothing selected ends as success and runs no calculation.
            if (calculateViewsForm.SelectedViews.IsNullOrEmptyValrefen())
            {
                return Result.Succeeded;
            }
            List<ViewWrapper> wrappers = calculateViewsForm.SelectedViews.ToList();
            wrappers.ForEach(x => x.ApplyDaylightFunction());
            // OfType drops any wrapped view that is not a View3D, so only 3D views reach the
            // calculation.
            IEnumerable<View3D> views = wrappers.Select(v => v.View).OfType<View3D>();
            IEnumerable<string> viewNames = views.Select(x => x.Name);
            if (CalculateViewExportContext.Calculate(Doc, views, calculateViewsForm.IsolateViews, CalculationMode, LightComponent) == CalculateViewExportContext.ExportStatus.Succeeded)
            {
                return Result.Succeeded;
            }
            return Result.Failed;
        }
        else if (result == DialogResult.Cancel)
        {
            SaveFormSettings(Doc, calculateViewsForm);
            return Result.Succeeded;
        }
        // Any dialog result other than OK or Cancel fails the command.
        return Result.Failed;
    }
    private void SaveFormSettings(Document doc, CalculateViewsForm form)
    {
        // Views are stored by UniqueId in a hash set keyed by document, so duplicate selections
        // collapse to one id.
        CalculateViewsForm.SelectedViewIdsSettings[doc] = form.SelectedViews.Select(v => v.View.UniqueId).ToHashSet();
        CalculateViewsForm.IsolateViewsSettings[doc] = form.IsolateViews;
    }
    private IEnumerable<ViewWrapper> GetApplicable3DViews()
    {
        FilteredElementCollector fec = new FilteredElementCollector(Doc);
        fec.OfClass(typeof(View3D));
        // Excludes view templates and perspective views; the query stays lazy until the dialog
        // enumerates it.
        IEnumerable<View3D> views = fec.ToElements().Cast<View3D>().Where(x => x.IsTemplate == false).Where(x => x.IsPerspective == false);
        return views.Select(x => ViewWrapper.Create(x));
    }
    /// <summary>
    /// One element gives that view's name, several or none give "Combined".
    /// </summary>
    protected override string? GetEnviornmentName(List<ElementInfo> views) => views.Count != 1 ? "Combined" : (views.First().Element as View)?.Name.EmptyIfNull();
}
