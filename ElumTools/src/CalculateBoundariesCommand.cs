/*
 * Calculates several boundary elements. It takes them from the current selection when that holds
 * any, and otherwise asks the user to pick them.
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
public class CalculateBoundariesCommand : CalculateBoundariesBaseCommand
{    
    public CalculateBoundariesCommand() : base() { }

    protected override IEnumerable<ElementInfo?> SelectBoundaryElements()
    {
        if(UIDoc is null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo>();
        }

        // Only selected elements that BoundaryElement.IsInstance accepts are kept. If none remain,
        // the interactive multi-pick runs instead.
        var elements = BoundaryElement.Create(SelectedElements.Where(e => BoundaryElement.IsInstance(e)), false);
        if(elements.IsNullOrEmptyValrefen())
        {
            elements = UIDoc!.SelectBoundaryElements().EmptyIfNullValrefen();
        }
        // Each BoundaryElement yields its ElementInfo, which CalculateBoundariesBaseCommand then
        // filters for null entries and missing Elements.
        return elements?.Select(b => b.Element);
    }
}
