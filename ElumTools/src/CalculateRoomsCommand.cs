/*
 * Lets the user pick several rooms and hands each, wrapped as ElementInfo, to the shared boundary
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
public class CalculateRoomsCommand : CalculateBoundariesBaseCommand
{    
    public CalculateRoomsCommand() : base() { }

    protected override IEnumerable<ElementInfo?> SelectBoundaryElements()
    {
        if(UIDoc is null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            // With no UI document nothing can be picked, and the empty result ends the command as
            // Cancelled.
            return Enumerable.Empty<ElementInfo>();
        }

        var elements = UIDoc!.SelectRooms();
        // A null result from the pick becomes an empty sequence.
        return elements.EmptyIfNullValrefen().Select(x => new ElementInfo(x));
    }
}
