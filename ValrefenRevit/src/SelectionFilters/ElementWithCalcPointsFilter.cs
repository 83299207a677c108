/*
 * Accepts an element when it is a calculation points definition instance, a boundary element, or
 * an element for which the command cache returns at least one definition instance. The first two
 * tests return before the cache is asked, and every reference is accepted.
 */
using System;
using System.Linq;
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace Valrefen.Revit.SelectionFilters
{
    [SupportedOSPlatform("windows")]
    public class ElementWithCalcPointsFilter : ISelectionFilter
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

            // Needs to have calc
            CalcPointsDefinitionInstance[] instances = ElumToolsCommandCache.GetCalcPointsDefinitionInstances(new Element[] { element }).ToArray();

            // The cache is queried with a one-element array, and any returned instance is enough.
            if (instances.Count() > 0)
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
