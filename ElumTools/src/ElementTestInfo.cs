/*
 * Captures an element's id, name and category name as plain values so they stay readable without
 * holding the Element.
 */
using System.Runtime;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;

using Autodesk.Revit.DB;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI.Selection;
using Autodesk.Revit.UI;
using System.Windows.Controls;

namespace ElumTools
{
    public class ElementTestInfo
    {
        public long Id { get; set; }
        public string Name { get; set; }
        public string Category { get; set; }
        public ElementTestInfo(Element element)
        {
            Id = element.Id.Value;
            Name = element.Name;
            // Elements without a category leave Category null.
            if (element.Category != null)
                Category = element.Category.Name;



        }
    }
}
