/*
 * Lets the user pick one room, as a SpatialElement, and passes it to the shared boundary
 * calculation in CalculateBoundariesBaseCommand.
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
public class CalculateRoomCommand : CalculateBoundariesBaseCommand
{    
    public CalculateRoomCommand() : base() { }

    protected override IEnumerable<ElementInfo?> SelectBoundaryElements()
    {
        if(UIDoc is null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo>();
        }

        SpatialElement[] element = [UIDoc!.SelectRoom()];
        // Wrapping always yields a non-null ElementInfo, so an empty pick survives this filter. It
        // is dropped later by the Element check in ExecuteCalculation.
        return element.Select(x => new ElementInfo(x)).WhereNotNullValrefen();
    }
}
