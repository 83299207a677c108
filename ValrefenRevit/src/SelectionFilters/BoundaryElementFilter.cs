/*
 * Lets the user pick only elements that BoundaryElement.IsInstance accepts once wrapped in
 * ElementInfo. Every reference on an accepted element is allowed.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace Valrefen.Revit.SelectionFilters
{
    [SupportedOSPlatform("windows")]
    public class BoundaryElementFilter : ISelectionFilter
    {
        public bool AllowElement(Element element)
        {
            return BoundaryElement.IsInstance(new ElementInfo(element));
        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return true;
        }
    }
}
