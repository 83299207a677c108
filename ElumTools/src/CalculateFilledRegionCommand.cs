/*
 * Lets the user pick one filled region and passes it to the shared boundary calculation in
 * CalculateBoundariesBaseCommand.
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
public class CalculateFilledRegionCommand : CalculateBoundariesBaseCommand
{    
    public CalculateFilledRegionCommand() : base() { }

    protected override IEnumerable<ElementInfo?> SelectBoundaryElements()
    {
        if(UIDoc is null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo>();
        }

        FilledRegion[] element = [UIDoc!.SelectFilledRegion()];
        // The ElementInfo wrapper is not null even when the pick is, so WhereNotNullValrefen keeps
        // it. An empty pick is left to the Element check in ExecuteCalculation.
        return element.Select(x => new ElementInfo(x)).WhereNotNullValrefen();
    }
}
