/*
 * Selection filter that refuses openings and spatial elements, accepts filled regions only when
 * they are drawn in a plan view, and accepts every other element. References are never filtered
 * further.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace Valrefen.Revit.SelectionFilters
{
    public class CalcPointMaskingElementFilter : ISelectionFilter
    {
        public bool AllowElement(Element element)
        {
            if (element is Opening)
            {
                return false;
            }

            if (element is SpatialElement)
            {
                return false;
            }

            if (element is FilledRegion)
            {
                // OwnerViewId is looked up in the element's own document. A region owned by any
                // other view type, or whose view is not found, is refused.
                ElementId id = ((FilledRegion)element).OwnerViewId;

                if (element.Document.GetElement(id) is ViewPlan)
                {
                    return true;
                }

                return false;
            }

            return true;
        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return true;
        }
    }
}
