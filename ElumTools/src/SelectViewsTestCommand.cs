/*
 * Counts the selected views when the Project Browser is the active view and reports the number in
 * a message box. In any other view it reports that no views are selected. Both outcomes return
 * Cancelled.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using MessageBox = System.Windows.Forms.MessageBox;

namespace ElumTools;

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
[Autodesk.Revit.Attributes.Transaction(TransactionMode.ReadOnly)]
public class SelectViewsTestCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        // Failed is returned when either the document or its active view is missing, because the
        // view type is read next.
        if (Doc == null || Doc.ActiveView == null)
        {
            Valrefen.Revit.RevitMessages.NullReferenceDetected("Document or ActiveView");
            return Result.Failed;
        } 
        
        if (Doc.ActiveView.ViewType == ViewType.ProjectBrowser)
        {
            // OfType drops any selected element that is not a View, so only views are counted.
            List<View> viewSchedules = SelectedElements.Select(e => e.Element).OfType<View>().ToList();
            MessageBox.Show($"{viewSchedules.Count} views selected");
        } else
        {
            MessageBox.Show("No views selected");
        }
        
        return Result.Cancelled;
    }
}
