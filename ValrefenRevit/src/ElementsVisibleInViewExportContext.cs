/*
 * Collects, per document, the ids of elements that a Revit custom export of a 3D view reaches, so
 * callers can ask which elements are visible in that view, including elements in linked documents.
 * The constructor seeds the host document and records the link instances visible in the view.
 * During the export, OnLinkBegin and OnLinkEnd push and pop the current document on a stack, and
 * OnElementBegin files each element id under the title of the document on top. Once the export is
 * done, GetElements, GetElementIds, get_ElementVisibleInView and VisibleElementsCount read the
 * collected sets.
 */
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;

namespace Valrefen.Revit
{
    /// <summary>
    /// Retrieves elements visible in 3D view.
    /// </summary>
    public class ElementsVisibleInViewExportContext : IExportContext
    {
        View View3D;
        /// <summary>
        /// Documents and Elements are both keyed by document title, so two documents with the same
        /// title share one entry and one id set.
        /// </summary>
        Dictionary<string, Document> Documents = new Dictionary<string, Document>();
        /// <summary>
        /// The top of the stack is the document whose elements are being reported right now; the
        /// host document stays at the bottom.
        /// </summary>
        Stack<Document> DocumentsStack = new Stack<Document>();

        /// <summary>
        /// Ids of the link instances visible in the view; OnElementBegin descends only into these
        /// elements.
        /// </summary>
        HashSet<ElementId> RevitLinkInstanceElements = new HashSet<ElementId>();
        public Dictionary<string, HashSet<ElementId>> Elements = new Dictionary<string, HashSet<ElementId>>();
        Stopwatch Watch;

        public ElementsVisibleInViewExportContext(View view3D)
        {
            View3D = view3D;
            Initialize();
        }

        /// <summary>
        /// Clears all state and makes the host document the current document, so the host has an
        /// empty set even if the export reports none of its elements.
        /// </summary>
        void Initialize()
        {
            Documents.Clear();
            var doc = View3D.Document;
            Documents[doc.Title] = doc;

            DocumentsStack.Clear();
            DocumentsStack.Push(doc);

            Elements.Clear();
            Elements.Add(doc.Title, new HashSet<ElementId>());

            RevitLinkInstanceElements.Clear();
            // The view-scoped collector yields only link instances visible in View3D, and it takes
            // them from the host document.
            using (var collector = new FilteredElementCollector(View3D.Document, View3D.Id).OfClass(typeof(RevitLinkInstance)))
            {
                foreach (var element in collector)
                {
                    RevitLinkInstanceElements.Add(element.Id);
                }
            }
        }

        public bool get_ElementVisibleInView(Document doc, ElementId id)
        {
            HashSet<ElementId> eids = null;
            // A document the export never reached has no set, so any id in it counts as not
            // visible.
            if (Elements.TryGetValue(doc.Title, out eids))
            {
                if (eids.Contains(id))
                {
                    return true;
                }
            }
            return false;
        }

        public IEnumerable<Element> GetElements()
        {
            foreach (var title in Elements.Keys)
            {
                // Every title in Elements also has an entry in Documents, because Initialize and
                // OnLinkBegin fill both together, so this lookup finds a document.
                var doc = Documents[title];
                var eids = Elements[title];
                foreach (var eid in eids)
                {
                    // Elements are looked up lazily, one at a time, as the caller enumerates.
                    yield return doc.GetElement(eid);
                }
            }
        }

        public HashSet<ElementId> GetElementIds(Document doc)
        {
            // Returns a copy so the caller can change it without affecting the collected set; a
            // title with no entry makes the indexer throw KeyNotFoundException.
            return new HashSet<ElementId>(Elements[doc.Title]);
        }


        public int VisibleElementsCount
        {
            get
            {
                // Totals across all documents; for example, 120 host ids and 30 linked ids give
                // 150.
                return Elements.Values.Sum(v => v.Count);
            }
        }

        #region IExportContext Members

        public bool Start()
        {
            Watch = Stopwatch.StartNew();
            return true;
        }

        public void Finish()
        {
            Watch.Stop();
        }

        public RenderNodeAction OnViewBegin(ViewNode node)
        {
            return RenderNodeAction.Proceed;
        }

        public void OnViewEnd(ElementId elementId)
        {
        }

        public RenderNodeAction OnLinkBegin(LinkNode node)
        {
            var link = node.GetDocument();
            DocumentsStack.Push(link);
            Documents[link.Title] = link;
            // The same linked document can be entered more than once, for example through several
            // instances of one link, so its existing set is kept and further ids merge into it.
            if (!Elements.ContainsKey(link.Title))
            {
                Elements.Add(link.Title, new HashSet<ElementId>());
            }
            return RenderNodeAction.Proceed;
        }

        public void OnLinkEnd(LinkNode node)
        {
            // Makes the document that was current before this link current again.
            DocumentsStack.Pop();
        }

        public RenderNodeAction OnElementBegin(ElementId elementId)
        {
            // The id is recorded before the method decides whether to descend, so every element
            // the export reports is counted.
            Elements[DocumentsStack.Peek().Title].Add(elementId);
            if (RevitLinkInstanceElements.Contains(elementId))
            {
                // Proceeding into a link instance lets the export reach the linked document's
                // elements; every other element is skipped, so its geometry is never processed.
                return RenderNodeAction.Proceed;
            }
            else
            {
                return RenderNodeAction.Skip;
            }
        }

        public void OnElementEnd(ElementId elementId)
        {
        }

        public RenderNodeAction OnInstanceBegin(InstanceNode node)
        {
            // Instance and face content is skipped because only element ids are collected.
            return RenderNodeAction.Skip;
        }

        public void OnInstanceEnd(InstanceNode node)
        {
        }

        public RenderNodeAction OnFaceBegin(FaceNode node)
        {
            return RenderNodeAction.Skip;
        }

        public void OnFaceEnd(FaceNode node)
        {
        }

        public void OnMaterial(MaterialNode node)
        {
        }

        public void OnPolymesh(PolymeshTopology node)
        {
        }

        public void OnRPC(RPCNode node)
        {
        }

        public void OnLight(LightNode node)
        {
        }

        public bool IsCanceled()
        {
            // The export is never cancelled.
            return false;
        }

        #endregion  
    }
}
