/*
 * Restricts picking to elements whose category is one of a given list of built-in categories,
 * compared by the category id's numeric value. Elements without a category are refused, and every
 * reference is accepted.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace Valrefen.Revit.SelectionFilters
{
    public class CategoryFilter : ISelectionFilter
    {
        /// <summary>
        /// Public and settable, so the allowed list can be changed after construction.
        /// </summary>
        public IList<BuiltInCategory> Categories { get; set; }

        public CategoryFilter(BuiltInCategory category)
        {
            Categories = new List<BuiltInCategory>();
            Categories.Add(category);
        }

        /// <summary>
        /// Keeps the caller's list itself, so later changes to that list also change what the
        /// filter accepts.
        /// </summary>
        public CategoryFilter(IList<BuiltInCategory> categories)
        {
            Categories = categories;
        }

        public CategoryFilter(params BuiltInCategory[] categories)
        {
            Categories = categories.ToList();
        }

        public bool AllowElement(Element element)
        {
            if (element.Category == null)
            {
                return false;
            }

            // The category id value is cast to BuiltInCategory and searched in the list. For
            // example, a wall matches only if OST_Walls is in the list.
            if (Categories.Contains((BuiltInCategory)element.Category.Id.Value))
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
