/*
 * Allows selecting only elements that CalcPointsDefinitionInstance.IsInstance accepts, passing the
 * element directly without an ElementInfo wrapper. Every reference is allowed.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace Valrefen.Revit.SelectionFilters
{
    [SupportedOSPlatform("windows")]
    public class CalcPointsDefinitionInstanceFilter : ISelectionFilter
    {
        public bool AllowElement(Element element)
        {
            return CalcPointsDefinitionInstance.IsInstance(element);
        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return true;
        }
    }
}
