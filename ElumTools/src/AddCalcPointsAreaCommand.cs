using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;

namespace ElumTools;

/// <summary>
/// The external command allowing to add elements which are used to
/// generate calculation points. The user chooses the Area as the 
/// element for which calc points are generated.
/// </summary>

[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class AddCalcPointsAreaCommand : AddCalcPointsBoundariesBaseCommand
{
    protected override IEnumerable<ElementInfo> SelectCalcPointsElements()
    {
        // A missing UIDocument is reported, and an empty sequence lets the base command go on with
        // nothing to add.
        if (UIDoc == null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo>();
        }
        else return new ElementInfo[] { new(UIDoc.SelectArea()) }.WhereNotNullValrefen();
    }
}
