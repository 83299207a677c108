/*
 * Lets the user pick one Area and hands it to the shared boundary calculation in
 * CalculateBoundariesBaseCommand, which runs the checks, export and calculation.
 */
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;
using ElumTools;
using Properties = ElumTools.Properties;

namespace ElumTools;

[SupportedOSPlatform("windows")]
[TransactionAttribute(TransactionMode.Manual)]
public class CalculateAreaCommand : CalculateBoundariesBaseCommand
{
    public CalculateAreaCommand() : base() { }

    protected override IEnumerable<ElementInfo?> SelectBoundaryElements()
    {
        if(UIDoc is null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo>();
        }

        // The ElementInfo wrapper is never null, so WhereNotNullValrefen keeps it even for an
        // empty pick. That case is left to the Element null check in ExecuteCalculation.
        Area? element = UIDoc!.SelectArea() as Area;
        return new[] { new ElementInfo(element) }.WhereNotNullValrefen();
    }
}
