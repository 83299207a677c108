/*
 * Collects the luminaire family instances in a 3D view, with the light sources Revit reports for
 * each, by serving as the callback target of a Revit custom export. Revit calls Start, then the
 * view, element, link, instance and light callbacks in traversal order. A stack of documents
 * tracks which document, host or link, owns the element being visited. OnElementBegin chooses
 * which elements to enter and opens per-element state, which OnLight fills and OnElementEnd turns
 * into a LuminaireFamilyInstance; instances of one family type share one symbol object. An
 * optional filter limits the export to given instances, linked models are entered only on request,
 * and results are read from LuminaireInstances afterwards.
 */
using Autodesk.Revit.DB;
using InstanceNode = Autodesk.Revit.DB.InstanceNode;
using Autodesk.Revit.DB.Visual;
using Valrefen.Core;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public class LuminairesViewExportContext : IExportContext
    {
        /// <summary>
        /// Maps each visited document, host or link, to itself; GetElements uses it to find the
        /// document for each id set.
        /// </summary>
        Dictionary<Document, Document> Documents = new Dictionary<Document, Document>();
        /// <summary>
        /// The view's document sits at the bottom; OnLinkBegin pushes and OnLinkEnd pops, so Peek
        /// gives the document whose element is being visited.
        /// </summary>
        Stack<Document> DocumentsStack = new Stack<Document>();
        HashSet<ElementId> RevitLinkInstanceElements = new HashSet<ElementId>();
        /// <summary>
        /// Per-document sets of element ids, read by get_ElementVisibleInView and GetElements; each
        /// visited document gets an empty set when it is first seen.
        /// </summary>
        Dictionary<Document, HashSet<ElementId>> Elements = new Dictionary<Document, HashSet<ElementId>>();
        /// <summary>
        /// Keyed by family symbol UniqueId, so every luminaire of the same type ends up holding the
        /// first LuminaireFamilySymbol built for that type.
        /// </summary>
        Dictionary<string, LuminaireFamilySymbol> SymbolsCache = new Dictionary<string, LuminaireFamilySymbol>();
        List<LuminaireFamilyInstance> _LuminaireInstances = new List<LuminaireFamilyInstance>();

        View View;
        /// <summary>
        /// Same as the three-argument constructor with no filter, so every luminaire reached in the
        /// traversal is kept.
        /// </summary>
        public LuminairesViewExportContext(View view3D, bool includeLinkedModels) : this(view3D, includeLinkedModels, null)
        {

        }

        bool IncludedLinkedModels;
        /// <summary>
        /// Filter to bypasse element's geometry traversal calculation
        /// <para/>The ExporterContext will ignore all elements exluded
        /// by the Filter.
        /// </summary>
        public Dictionary<ElementId, LuminaireFamilyInstance> Filter { get; set; }
        /// <summary>
        /// UniqueIds of every filtered instance, including those whose ElementId is shared with
        /// an instance from another document.
        /// </summary>
        HashSet<string> FilterUniqueIds;
        /// <summary>
        /// Decides whether an element of the current document is in the filter. A match on
        /// ElementId alone is not enough, since ids repeat across host and links: the stored
        /// instance must come from the current document, or else the current document's element
        /// with that id must have a UniqueId listed in FilterUniqueIds.
        /// </summary>
        private bool ElementPassesFilter(ElementId id)
        {
            if (Filter == null) return true;

            LuminaireFamilyInstance instance = null;
            // Example: host and link instances both have ElementId 57 but UniqueIds A and B;
            // Filter holds only the host one, so inside the link the first test fails and the
            // second finds B in FilterUniqueIds.
            if (Filter.TryGetValue(id, out instance) && instance.Instance.Document.Equals(DocumentsStack.Peek()))
            {
                return true;
            }
            if (instance != null && FilterUniqueIds != null && FilterUniqueIds.Contains(DocumentsStack.Peek().GetElement(id)?.UniqueId))
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// Keeps the view and the link choice, builds the filter lookups when a filter is given,
        /// then resets traversal state through Initialize.
        /// </summary>
        public LuminairesViewExportContext(View view3D, bool includeLinkedModels, IEnumerable<LuminaireFamilyInstance> filter)
        {
            View = view3D;
            IncludedLinkedModels = includeLinkedModels;

            if (filter != null)
            {
                // Only unique element are kept
                Filter = filter.DistinctBy(x => x.Instance.UniqueId).GroupBy(k => k.Instance.Id).ToDictionary(g => g.Key, g => g.First());
                // This set keeps every UniqueId, including those left out of Filter because
                // another instance with the same ElementId came first, which ElementPassesFilter
                // relies on.
                FilterUniqueIds = new HashSet<string>(filter.Select(x => x.Instance.UniqueId));
            }

            Initialize();
        }

        /// <summary>
        /// Resets all per-export state so that the view's document is current and has an empty id
        /// set; the callbacks call Peek and so assume the stack is not empty.
        /// </summary>
        void Initialize()
        {
            Documents.Clear();
            var doc = View.Document;
            Documents[doc] = View.Document;
            DocumentsStack.Clear();
            DocumentsStack.Push(View.Document);
            Elements.Clear();
            Elements.Add(doc, new HashSet<ElementId>());
            RevitLinkInstanceElements.Clear();
            using (FilteredElementCollector collector = new FilteredElementCollector(View.Document))
            {
                // Find all nested RevitLinkInstances to collect all nested parent Ids
                foreach (Element element in collector.OfClass(typeof(RevitLinkInstance)))
                {
                    RevitLinkInstanceElements.Add(element.Id);
                }
            }
        }

        /// <summary>
        /// True only when the id is in the set recorded for that document; a document that was
        /// never visited gives false.
        /// </summary>
        public bool get_ElementVisibleInView(Document doc, ElementId id)
        {
            HashSet<ElementId> elements = null;
            if (Elements.TryGetValue(doc, out elements))
            {
                if (elements.Contains(id))
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Lazily yields the element for every recorded id, looking each one up in its own document
        /// so ids from links resolve in the link.
        /// </summary>
        public IEnumerable<Element> GetElements()
        {
            foreach (var elementsmap in Elements)
            {
                var doc = Documents[elementsmap.Key];
                var ids = Elements[elementsmap.Key];
                foreach (var id in ids)
                {
                    yield return doc.GetElement(id);
                }
            }
        }

        Stopwatch Watch;
        /// <summary>
        /// Starts the timer for the export and returns true so Revit carries on with the traversal;
        /// Finish stops the timer, so Start must come first.
        /// </summary>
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

        /// <summary>
        /// Makes the linked document current for the elements that follow until OnLinkEnd, and
        /// registers it the first time it is seen. The push happens whether or not the link is
        /// entered; returning Skip when IncludedLinkedModels is false leaves the link's contents
        /// out.
        /// </summary>
        public RenderNodeAction OnLinkBegin(LinkNode node)
        {
            Document doc = node.GetDocument();
            DocumentsStack.Push(doc);
            Documents[doc] = doc;
            if (!Elements.ContainsKey(doc))
            {
                Elements.Add(doc, new HashSet<ElementId>());
            }
            if (IncludedLinkedModels == true)
            {
                return RenderNodeAction.Proceed;
            }
            else
            {
                return RenderNodeAction.Skip;
            }
        }
        public void OnLinkEnd(LinkNode node)
        {
            // Restores the document that owns the link instance, pairing with the push in
            // OnLinkBegin.
            DocumentsStack.Pop();
        }

        /// <summary>
        /// State for the luminaire being traversed: set in OnElementBegin, filled by OnLight, then
        /// consumed and cleared in OnElementEnd; null outside a luminaire.
        /// </summary>
        LuminaireFamilyInstance CurrentLuminaireInstance = null;
        List<FbxLightSource> CurrentLuminaireSources = null;
        /// <summary>
        /// Elements that are not luminaires, or that fail the filter, are skipped so Revit does not
        /// walk their geometry.
        /// </summary>
        public RenderNodeAction OnElementBegin(ElementId elementId)
        {
            // Link instances must be entered so OnLinkBegin can decide whether to traverse them.
            if (DocumentsStack.Peek().GetElement(elementId) is RevitLinkInstance)
            {
                return RenderNodeAction.Proceed;
            }
            if (ElementPassesFilter(elementId))
            {
                var element = DocumentsStack.Peek().GetElement(elementId);
                if (LuminaireFamilyInstance.IsLuminaireFamilyInstance(element))
                {
                    CurrentLuminaireInstance = new LuminaireFamilyInstance(element);
                    CurrentLuminaireSources = new List<FbxLightSource>();
                    // Proceed lets Revit descend into the family instance so that its light nodes
                    // reach OnLight.
                    return RenderNodeAction.Proceed;
                }
            }
            return RenderNodeAction.Skip;
        }
        public void OnElementEnd(ElementId elementId)
        {
            if (CurrentLuminaireInstance != null)
            {
                // Replace Symbol instance when possible
                var instance = new LuminaireFamilyInstance(CurrentLuminaireInstance.Instance, CurrentLuminaireSources);
                LuminaireFamilySymbol s = null;
                // Example: for three fixtures of one type, the first stores its symbol and the
                // next two have theirs replaced by that same object.
                if (SymbolsCache.TryGetValue(instance.Instance.Symbol.UniqueId, out s))
                {
                    instance.Symbol = s;
                }
                else
                {
                    SymbolsCache[instance.Instance.Symbol.UniqueId] = instance.Symbol;
                }
                _LuminaireInstances.Add(instance);
            }
            // Cleared after every element, skipped ones included, so lights met later cannot
            // attach to this luminaire.
            CurrentLuminaireInstance = null;
            CurrentLuminaireSources = null;
        }

        /// <summary>
        /// Filled in traversal order with one entry per luminaire element ended; read after the
        /// export.
        /// </summary>
        public IReadOnlyList<LuminaireFamilyInstance> LuminaireInstances { get { return _LuminaireInstances; } }

        /// <summary>
        /// Instance nodes are entered only inside a luminaire, where they can lead to light nodes;
        /// elsewhere their geometry is skipped.
        /// </summary>
        public RenderNodeAction OnInstanceBegin(InstanceNode node)
        {
            if (CurrentLuminaireInstance == null) return RenderNodeAction.Skip;
            else return RenderNodeAction.Proceed;
        }
        public void OnInstanceEnd(InstanceNode node)
        {
        }
        /// <summary>
        /// Faces carry no light data, so their meshes are never traversed.
        /// </summary>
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
            // Lights are kept only inside a luminaire; a light node met outside one is converted
            // but then dropped.
            var fbxLight = node.FbxLightSource();
            if (CurrentLuminaireSources != null)
                CurrentLuminaireSources.Add(fbxLight);
        }


        private void PrintAsset(Asset asset)
        {
        }
        private void PrintAssetProperty(AssetProperty p)
        {
        }
        /// <summary>
        /// Formats an asset property as text by switching on its Type and casting to the matching
        /// typed overload; APT_Asset gives null, and the remaining kinds get a fixed message.
        /// </summary>
        private string AssetPropertyValue(AssetProperty p)
        {
            switch (p.Type)
            {
                case AssetPropertyType.APT_Boolean:
                    return AssetPropertyValue(p as AssetPropertyBoolean);
                case AssetPropertyType.APT_Distance:
                    return AssetPropertyValue(p as AssetPropertyDistance);
                case AssetPropertyType.APT_Double:
                    return AssetPropertyValue(p as AssetPropertyDouble);
                case AssetPropertyType.APT_DoubleMatrix44:
                    return AssetPropertyValue(p as AssetPropertyDoubleMatrix44);
                case AssetPropertyType.APT_DoubleArray2d:
                    return AssetPropertyValue(p as AssetPropertyDoubleArray2d);
                case AssetPropertyType.APT_DoubleArray3d:
                    return AssetPropertyValue(p as AssetPropertyDoubleArray3d);
                case AssetPropertyType.APT_DoubleArray4d:
                    return AssetPropertyValue(p as AssetPropertyDoubleArray4d);
                case AssetPropertyType.APT_Enum:
                    return AssetPropertyValue(p as AssetPropertyEnum);
                case AssetPropertyType.APT_Float:
                    return AssetPropertyValue(p as AssetPropertyFloat);
                case AssetPropertyType.APT_FloatArray:
                    return AssetPropertyValue(p as AssetPropertyFloatArray);
                case AssetPropertyType.APT_Int64:
                    return AssetPropertyValue(p as AssetPropertyInt64);
                case AssetPropertyType.APT_Integer:
                    return AssetPropertyValue(p as AssetPropertyInteger);
                case AssetPropertyType.APT_List:
                    return AssetPropertyValue(p as AssetPropertyList);
                case AssetPropertyType.APT_Reference:
                    return AssetPropertyValue(p as AssetPropertyReference);
                case AssetPropertyType.APT_String:
                    return AssetPropertyValue(p as AssetPropertyString);
                case AssetPropertyType.APT_Time:
                    return AssetPropertyValue(p as AssetPropertyTime);
                case AssetPropertyType.APT_UInt64:
                    return AssetPropertyValue(p as AssetPropertyUInt64);
                case AssetPropertyType.APT_Asset:
                    return null;
                case AssetPropertyType.APT_Properties:
                    return "Asset has multiple properties.";
                case AssetPropertyType.APT_Unknown:
                    return "Unkown asset property value.";
                default:
                    return "Unsupported asset property value.";
            }
        }
        string AssetPropertyValue(AssetPropertyBoolean p)
        {
            return p.Value.ToString();
        }
        string AssetPropertyValue(AssetPropertyDistance p)
        {
            return p.Value.ToString();
        }
        string AssetPropertyValue(AssetPropertyDouble p)
        {
            return p.Value.ToString();
        }
        string AssetPropertyValue(AssetPropertyDoubleArray2d p)
        {
            return AssetPropertyValue(p.Value);
        }
        string AssetPropertyValue(AssetPropertyDoubleArray3d p)
        {
            return AssetPropertyValue(p.GetValueAsDoubles().ToArray());
        }
        string AssetPropertyValue(AssetPropertyDoubleArray4d p)
        {
            return AssetPropertyValue(p.GetValueAsDoubles().ToArray());
        }
        string AssetPropertyValue(AssetPropertyDoubleMatrix44 p)
        {
            return AssetPropertyValue(p.Value);
        }
        string AssetPropertyValue(DoubleArray value)
        {
            return $"[{string.Join(", ", value.ToArray())}]";
        }
        /// <summary>
        /// Array forms render as comma-separated values in brackets; for example, 1 and 2.5 give
        /// "[1, 2.5]", with numbers formatted in the current culture.
        /// </summary>
        string AssetPropertyValue(double[] value)
        {
            return $"[{string.Join(", ", value)}]";
        }
        string AssetPropertyValue(AssetPropertyEnum p)
        {
            return p.Value.ToString();
        }
        string AssetPropertyValue(AssetPropertyFloat p)
        {
            return p.Value.ToString();
        }
        string AssetPropertyValue(AssetPropertyFloatArray p)
        {
            return $"[{string.Join(", ", p.GetValue())}]";
        }
        string AssetPropertyValue(AssetPropertyInt64 p)
        {
            return p.Value.ToString();
        }
        string AssetPropertyValue(AssetPropertyInteger p)
        {
            return p.Value.ToString();
        }
        string AssetPropertyValue(AssetPropertyList p)
        {
            return p.GetValue().ToString();
        }
        string AssetPropertyValue(AssetPropertyReference p)
        {
            return p.ToString();
        }
        string AssetPropertyValue(AssetPropertyString p)
        {
            return p.Value.ToString();
        }
        string AssetPropertyValue(AssetPropertyTime p)
        {
            return p.Value.ToString();
        }
        string AssetPropertyValue(AssetPropertyUInt64 p)
        {
            return p.Value.ToString();
        }



        /// <summary>
        /// Returning false means the export is never cancelled from here, so Revit traverses the
        /// whole view.
        /// </summary>
        public bool IsCanceled()
        {
            return false;
        }

    }
}
