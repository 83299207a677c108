/*
 * Lists, for each element the user selects, how it relates to the active view. It shows category,
 * family and type, hidden state, category visibility, whether a view-scoped collector finds it,
 * and its nested-component parent and children. Execute stores the view in a static property
 * before building the rows, and every row reads that one shared view. Each property queries Revit
 * only when it is read, so the results reflect the model when the grid asks for them.
 */
using System.Collections.Generic;
using System.Linq;

using Autodesk.Revit.DB;
using System;

using Valrefen.Revit;

namespace ElumTools
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    
    [Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    public class ElementViewInfoCommand : ElumToolsTestCommand
    {
        public override Autodesk.Revit.UI.Result Execute()
        {
            // Lists how each picked element relates to the active view.
            ElementViewInfo.View = ActiveCommandView;
            // The static View must be set first; the ViewName, HiddenInView and collector
            // properties all read it.
            new Valrefen.UI.GridForm("Element View Info", SafeUIDoc.SelectElements().Select(e => new ElementViewInfo(e)).ToList()).ShowDialog();
            return Autodesk.Revit.UI.Result.Succeeded;
        }

        class ElementViewInfo
        {
            private Element Element;

            public ElementViewInfo(Element element) => Element = element;



            /// <summary>
            /// Shared by all rows and overwritten on each run, so rows from one run always describe
            /// the most recent view.
            /// </summary>
            public static View View { get; set; }

            public string CategoryName
            {
                get
                {
                    if (Element.Category == null)
                    {
                        return Element.ElumToolsCategoryName();
                    }

                    // With a category present this yields, for example, "Name (Walls)"; without
                    // one only the extension's name is returned.
                    return $"{Element.ElumToolsCategoryName()} ({Element.Category.Name})";
                }
            }

            public string FamilyName
            {
                get
                {
                    // Non-family-instances, such as walls, have no symbol, so this and TypeName
                    // return null.
                    if (Element is not FamilyInstance instance)
                    {
                        return null;
                    }

                    return instance.Symbol.Family.Name;

                }
            }

            public string TypeName
            {
                get
                {
                    if (Element is not FamilyInstance instance)
                    {
                        return null;
                    }

                    return instance.Symbol.Name;
                }
            }


            public string ElementName
            {
                get
                {
                    return Element.Name;
                }
            }

            public string ViewName
            {
                get
                {
                    return View.Name;

                }
            }

            public bool HiddenInView
            {
                get
                {
                    return Element.IsHidden(View);
                }
            }

            public bool CategoryVisibleInView
            {
                get
                {
                    return Element.CategoryVisibleInView(View);
                }
            }

            /// <summary>
            /// Checks whether the element is among the elements that a collector scoped to the view
            /// returns. It builds one collector limited to the element's own id and one scoped to
            /// the view, and then intersects the two id sets. For example, if element 123 appears
            /// in the view's collection, the intersection is {123} and the result is true.
            /// </summary>
            public bool VisibleInFilteredElementCollector
            {
                get
                {
                    List<ElementId> elementIds = new List<ElementId> { Element.Id };
                    // The project information element is excluded from both collectors, so asking
                    // about it always yields false.
                    List<ElementId> excludeIds = new List<ElementId> { View.Document.ProjectInformation.Id };

                    ICollection<ElementId> collectorElements;
                    using (var collector = new FilteredElementCollector(View.Document, elementIds))
                    {
                        collector.Excluding(excludeIds);
                        collectorElements = collector.ToElementIds();
                    }
                    ICollection<ElementId> viewCollection;
                    using (var viewCollector = new FilteredElementCollector(View.Document, View.Id))
                    {
                        viewCollector.Excluding(excludeIds);
                        viewCollection = viewCollector.ToElementIds();
                    }

                    var visibleElementIds = collectorElements.Intersect(viewCollection);

                    return visibleElementIds.Count() > 0;

                }
            }

            public string Parent
            {
                get
                {
                    // Null when the element is not a family instance or has no enclosing
                    // component.
                    return (Element as FamilyInstance)?.SuperComponent?.FullName();
                }
            }

            public List<string> Children
            {
                get
                {
                    var children = (Element as FamilyInstance)?.GetSubComponentIds();
                    // Each nested subcomponent id is turned into its full name; a
                    // non-family-instance yields null rather than an empty list.
                    return children?.Select(id => Element.Document.GetElement(id).FullName()).ToList();

                }
            }



        }
    }
}
