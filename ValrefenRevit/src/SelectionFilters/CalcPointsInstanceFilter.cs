/*
 * Accepts an element that is either a calculation points definition instance or a boundary
 * element, checked in that order so the boundary test runs only when the first fails. Every
 * reference is accepted.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace Valrefen.Revit.SelectionFilters
{
    [SupportedOSPlatform("windows")]
    public class CalcPointsInstanceFilter : ISelectionFilter
    {
        public bool AllowElement(Element element)
        {
            if (CalcPointsDefinitionInstance.IsInstance(element))
            {
                return true;
            }

            if (BoundaryElement.IsInstance(new ElementInfo(element)))
            {
                return true;
            }

            return false;
        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return true;
        }
    }
}
