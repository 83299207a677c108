/*
 * Filters picks by category at the reference level, so elements inside linked models can be
 * tested. AllowElement accepts everything, and AllowReference resolves each reference against the
 * host document and checks the element's category.
 */
using System.Linq;
using System.Collections.Generic;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;
using System.Runtime.Versioning;
using Valrefen.Core;

namespace Valrefen.Revit.SelectionFilters
{
    [SupportedOSPlatform("windows")]
    public class LinkCategoryFilter : ISelectionFilter
    {
        private Document _HostDocument;

        public LinkCategoryFilter(Document hostDocument, IList<BuiltInCategory> categories)
        {
            this._HostDocument = hostDocument;

            // Copied into a HashSet, so later changes to the caller's list have no effect and
            // duplicate categories collapse.
            this.Categories = categories.ToHashSet();
        }

        public HashSet<BuiltInCategory> Categories { get; set; }

        public bool AllowElement(Element element)
        {
            return true;
        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            ElementInfo elem = reference.GetElement(this._HostDocument);

            // A reference that can't be resolved, or an element without a category, gives no value
            // and is refused.
            long? categoryId = elem?.Element?.Category?.Id.Value;

            return categoryId.HasValue && this.Categories.Contains((BuiltInCategory)categoryId.Value);
        }
    }
}
