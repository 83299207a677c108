/*
 * Runs a lighting calculation on the active graphical view, which must be a 3D view; any other
 * view shows a message and fails. The view is wrapped, its daylight function is applied, and it is
 * passed as a one-element array, with isolation on, to CalculateViewExportContext.Calculate.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;
using System.Runtime.Versioning;
namespace ElumTools;
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class CalculateActiveViewCommand : CalculateBaseCommand
{
    protected override Result ExecuteCalculation()
    {
        Document doc = Doc;
        object obj = RevitExtensions.ActiveGraphicalViewDocOrUIDoc(Doc, UIDoc);
        View3D? view = obj as View3D;
        if (view == null)
        {
            RevitMessages.GraphicalView3dRequired();
            return Result.Failed;
        }
        ViewWrapper wrapper = ViewWrapper.Create(view);
        wrapper.ApplyDaylightFunction();
        // Only ExportStatus.Succeeded becomes Result.Succeeded; any other status fails the
        // command.
        return CalculateViewExportContext.Calculate(doc, new View3D[] { (View3D)wrapper.View }, true, CalculationMode, LightComponent) == CalculateViewExportContext.ExportStatus.Succeeded ? Result.Succeeded : Result.Failed;
    }
    /// <summary>
    /// One element names the environment after that view, and if it is not a View the name is null;
    /// zero or several elements give "Combined".
    /// </summary>
    protected override string? GetEnviornmentName(List<ElementInfo> views) => views.Count != 1 ? "Combined" : (views.First().Element as View)?.Name.EmptyIfNull();
}
