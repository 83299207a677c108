/*
 * Lets the user pick any number of Areas and feeds them, each wrapped as ElementInfo, into the
 * shared boundary calculation of CalculateBoundariesBaseCommand.
 */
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
public class CalculateAreasCommand : CalculateBoundariesBaseCommand
{    
    public CalculateAreasCommand() : base() { }

    protected override IEnumerable<ElementInfo?> SelectBoundaryElements()
    {
        if(UIDoc is null)
        {
            // Without a UI document nothing can be picked. The empty result makes
            // ExecuteCalculation return Cancelled.
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo>();
        }

        var elements = UIDoc!.SelectAreas();
        // A null selection becomes an empty sequence, which also ends in Cancelled.
        return elements.EmptyIfNullValrefen().Select(x => new ElementInfo(x));
    }
}
