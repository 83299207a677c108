/*
 * Calculates boundary elements from the current selection, or from a single interactive pick when
 * the selection holds none.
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
public class CalculateBoundaryCommand : CalculateBoundariesBaseCommand
{    
    public CalculateBoundaryCommand() : base() { }

    protected override IEnumerable<ElementInfo?>? SelectBoundaryElements()
    {
        if(UIDoc is null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo?>();
        }

        // Every accepted preselected element is kept, so this path can pass more than one element
        // to the base class.
        var elements = BoundaryElement.Create(SelectedElements.Where(e => BoundaryElement.IsInstance(e)), false);
        if(elements.IsNullOrEmptyValrefen())
        {
            // A null pick is removed, which leaves an empty sequence. The base class turns that
            // into Cancelled.
            elements = new[] { UIDoc!.SelectBoundaryElement() }.WhereNotNullValrefen();
        }
        return elements?.Select(b => b.Element);
    }
}
