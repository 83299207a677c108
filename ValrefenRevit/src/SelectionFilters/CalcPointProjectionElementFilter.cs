/*
 * Selection filter that refuses openings, spatial elements, filled regions, link instances, curve
 * elements, datum planes such as levels and grids, and annotation symbols, and accepts everything
 * else. The checks are type tests in order, and any single match refuses the element.
 * AllowReference accepts every reference.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Analysis;
using Autodesk.Revit.UI.Selection;

namespace Valrefen.Revit.SelectionFilters
{
    public class CalcPointProjectionElementFilter : ISelectionFilter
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
                return false;
            }

            if (element is RevitLinkInstance)
            {
                return false;
            }

            if (element is CurveElement)
            {
                return false;
            }

            if (element is DatumPlane)
            {
                return false;
            }

            if (element is AnnotationSymbol)
            {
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
