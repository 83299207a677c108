/*
 * Allows picking only elements that LineElement.IsInstance accepts once wrapped in ElementInfo.
 * Every reference passes.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace Valrefen.Revit.SelectionFilters
{
    [SupportedOSPlatform("windows")]
    public class LineElementFilter : ISelectionFilter
    {
        public bool AllowElement(Element element)
        {
            return LineElement.IsInstance(new ElementInfo(element));
        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return true;
        }
    }
}
