/*
 * Uses the current selection when it yields line elements, otherwise asks the user to pick lines.
 */
using Valrefen.Core;
using Valrefen.Revit;

namespace ElumTools;

/// <summary>
/// The command allowing to add calculation points based on lines.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class AddCalcPointsLinesCommand : AddCalcPointsLinesBaseCommand
{
    public override IEnumerable<ElementInfo> SelectCalcPointsElements()
    {
        if (UIDoc == null)
        {
            RevitMessages.NullReferenceDetected("UIDocument");
            return Enumerable.Empty<ElementInfo>();
        }
        var elements = LineElement.Create(SelectedElements);
        if (elements.IsNullOrEmptyValrefen())
        {
            elements = UIDoc.SelectLineElements();
        }
        // If the pick returns null the result is null, which the base Execute turns into an empty
        // list.
        return elements?.Select(b => b.Element)?.Select(x => new ElementInfo(x));
    }
}
