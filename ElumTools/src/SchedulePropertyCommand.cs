/*
 * Takes the first selected schedule view and reads each field of its definition in turn, without
 * using the fields, then returns Succeeded.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;
using System.Collections.Generic;
using System.Linq;

namespace ElumTools;

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
[Autodesk.Revit.Attributes.Transaction(TransactionMode.ReadOnly)]
public class SchedulePropertyCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        List<ViewSchedule> viewSchedules = SelectedElements.Select(e => e.Element).OfType<ViewSchedule>().ToList();
        
        // First throws if no schedule view is among the selected elements.
        ScheduleDefinition def1 = viewSchedules.First().Definition;

        // The index runs from 0 to count minus 1. A definition with zero fields skips the loop.
        for (int i = 0; i <= def1.GetFieldCount() - 1; i++)
        {
            ScheduleField field = def1.GetField(i);
        }
        return Result.Succeeded;
    }
}
