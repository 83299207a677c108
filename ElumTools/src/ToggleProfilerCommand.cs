/*
 * Toggles the global profiler. Turning it on shows a confirmation dialog, and turning it off shows
 * the collected report. The command opts out of license and document validation.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using static Valrefen.Core.ValrefenProfiler;
using Valrefen.Revit;
using Valrefen.Revit.SelectionFilters;
using Microsoft.VisualBasic;
using System.Windows;

namespace ElumTools;

[Autodesk.Revit.Attributes.Transaction(TransactionMode.ReadOnly)]
public class ToggleProfilerCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {


        if (Profiler.Enabled)
        {
            
            Profiler.Enabled = false;
            // The report is shown after profiling has been switched off.
            Profiler.ShowReport();
        }
        else
        {
            TaskDialog.Show("ValrefenProfiler", "Profiler Enabled");
            Profiler.Enabled = true;
        }
        

        // Both branches return Cancelled.
        return Result.Cancelled;
    }

    protected override bool RequiresLicense => false;

    protected override bool RequiresValidatedDocument => false;
}
