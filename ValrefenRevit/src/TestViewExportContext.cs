/*
 * During a Revit view export, this context receives the traversal callbacks and keeps a stack of
 * documents, so each element id is recorded under the host or link document it belongs to. Every
 * face it reaches is turned into an ISurfaceGeometry through GeometryParser and appended to
 * Surfaces. For each light it reads the light's transform and walks its asset properties. The
 * constructor calls Initialize, which must run before traversal, because OnElementBegin indexes
 * Elements by the top of the stack. Surfaces and GetElements are read once the export has
 * finished.
 */
using Autodesk.Revit.DB;
using InstanceNode = Autodesk.Revit.DB.InstanceNode;
using Autodesk.Revit.DB.Visual;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.UI;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    /// <summary>
    /// Export context that records every element it visits, per document, and builds surface
    /// geometry from each face it reaches. All links are always entered.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class TestViewExportContext : IExportContext
    {
        /// <summary>
        /// The view whose Document becomes the host document at the bottom of the stack; it is set
        /// once in the constructor.
        /// </summary>
        View View3D;

        /// <summary>
        /// Maps each document to itself. GetElements looks up every Elements key here, so
        /// Initialize and OnLinkBegin always add a document to both maps together.
        /// </summary>
        Dictionary<Document, Document> Documents = new Dictionary<Document, Document>();
        /// <summary>
        /// The top of the stack is the document whose elements are being visited: the host sits at
        /// the bottom, and each link is pushed on entry and popped on exit.
        /// </summary>
        Stack<Document> DocumentsStack = new Stack<Document>();
        /// <summary>
        /// Filled by Initialize from a collector over the host document only.
        /// </summary>
        HashSet<ElementId> RevitLinkInstanceElements = new HashSet<ElementId>();
        /// <summary>
        /// Keyed by document because element ids are unique only within one document.
        /// </summary>
        Dictionary<Document, HashSet<ElementId>> Elements = new Dictionary<Document, HashSet<ElementId>>();

        /// <summary>
        /// Initialize runs here, so the stack and maps are ready before the context is handed to an
        /// exporter.
        /// </summary>
        public TestViewExportContext(View view3D)
        {
            View3D = view3D;

            Initialize();
        }

        /// <summary>
        /// Places the host document at the bottom of the stack so DocumentsStack.Peek always has a
        /// document to return.
        /// </summary>
        void Initialize()
        {
            // Clearing first makes a repeated call start again from a single host entry instead of
            // adding to earlier results.
            Documents.Clear();
            Documents[View3D.Document] = View3D.Document;
            DocumentsStack.Clear();
            DocumentsStack.Push(View3D.Document);
            Elements.Clear();
            // Add would throw on a duplicate key; the Clear just above rules that out.
            Elements.Add(View3D.Document, new HashSet<ElementId>());
            RevitLinkInstanceElements.Clear();
            // The using block disposes the collector once the link instance ids are copied out.
            using (FilteredElementCollector collector = new FilteredElementCollector(View3D.Document))
            {
                // Find all nested RevitLinkInstances to collect all nested parent Ids
                foreach (Element element in collector.OfClass(typeof(RevitLinkInstance)))
                {
                    RevitLinkInstanceElements.Add(element.Id);
                }
            }
        }



        /// <summary>
        /// True only for ids that were recorded in OnElementBegin under the same document.
        /// </summary>
        public bool get_ElementVisibleInView(Document doc, ElementId id)
        {
            HashSet<ElementId> elements = null;
            // A document that was never pushed has no set, so the answer is false instead of an
            // exception.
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
        /// Each id is resolved against the document it was recorded under, because the same id can
        /// refer to different elements in different documents.
        /// </summary>
        public IEnumerable<Element> GetElements()
        {
            // The iterator is lazy: no lookup happens until the caller enumerates it, and the sets
            // must not change while it runs, so read it after the export is done.
            foreach (var elementsmap in Elements)
            {
                // This would throw for a key missing from Documents; the two maps are kept in step
                // so that cannot happen.
                var doc = Documents[elementsmap.Key];
                var ids = Elements[elementsmap.Key];
                foreach (var id in ids)
                {
                    yield return doc.GetElement(id);
                }
            }
        }



        /// <summary>
        /// Filled by OnFaceBegin in traversal order. Surfaces wraps this same list, so its count
        /// grows while the export runs.
        /// </summary>
        List<ISurfaceGeometry> _Surfaces = new List<ISurfaceGeometry>();
        public IReadOnlyList<ISurfaceGeometry> Surfaces { get { return _Surfaces; } }

        /// <summary>
        /// Returning true lets the export go on; no setup is needed here.
        /// </summary>
        public bool Start()
        {
            return true;
        }
        public void Finish()
        {
        }
        /// <summary>
        /// Proceed so that the view's elements are visited.
        /// </summary>
        public RenderNodeAction OnViewBegin(ViewNode node)
        {
            return RenderNodeAction.Proceed;
        }

        public void OnViewEnd(ElementId elementId)
        {
        }

        /// <summary>
        /// Creates the id set for a link the first time it is seen; a link shown more than once
        /// shares one set, and the HashSet ignores repeated ids.
        /// </summary>
        public RenderNodeAction OnLinkBegin(LinkNode node)
        {
            Document doc = node.GetDocument();
            DocumentsStack.Push(doc);
            // GetElements needs this entry to resolve the ids recorded under this link.
            Documents[doc] = doc;
            if (!Elements.ContainsKey(doc))
            {
                Elements.Add(doc, new HashSet<ElementId>());
            }
            // Always Proceed, so elements inside every link are visited and recorded.
            return RenderNodeAction.Proceed;
        }
        /// <summary>
        /// Pops the document pushed in OnLinkBegin so that later elements resolve against the
        /// enclosing document.
        /// </summary>
        public void OnLinkEnd(LinkNode node)
        {
            DocumentsStack.Pop();
        }
        public RenderNodeAction OnElementBegin(ElementId elementId)
        {
            var element = DocumentsStack.Peek().GetElement(elementId);
            // Records the id under the document currently being traversed, so elements inside a
            // link are stored under that link's document.
            Elements[DocumentsStack.Peek()].Add(elementId);
            // Proceed so that the element's instances, faces and lights are reached.
            return RenderNodeAction.Proceed;
        }
        public void OnElementEnd(ElementId elementId)
        {
        }
        public RenderNodeAction OnInstanceBegin(InstanceNode node)
        {
            // The symbol id is looked up in the document on top of the stack, so inside a link it
            // resolves against that link's document.
            var id = node.GetSymbolGeometryId().SymbolId;
            var element = DocumentsStack.Peek().GetElement(id);

            // Proceed so that faces and lights inside the instance are reached.
            return RenderNodeAction.Proceed;
        }
        public void OnInstanceEnd(InstanceNode node)
        {
        }
        /// <summary>
        /// Every visited face adds one surface entry, so a face reached through several instances
        /// is added once per instance.
        /// </summary>
        public RenderNodeAction OnFaceBegin(FaceNode node)
        {
            Face face = node.GetFace();

            // The result is appended exactly as returned, without a null check; the second
            // argument is passed as null.
            ISurfaceGeometry surface = GeometryParser.CreateSurfacesFromFace(face, null);
            _Surfaces.Add(surface);

            return RenderNodeAction.Proceed;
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
            // LightNode is a ContentNode, so the cast gives access to the node's transform and
            // asset.
            var transform = (node as ContentNode).GetTransform();
            // ToTransform3 converts the Revit transform into the project's own transform type.
            var transform3 = transform.ToTransform3();

            var asset = (node as ContentNode).GetAsset();
            // PrintAsset reads every property of the light's asset in index order.
            PrintAsset(asset);
        }
        /// <summary>
        /// Goes through every property index from 0 to Size - 1; an empty asset does nothing.
        /// </summary>
        private void PrintAsset(Asset asset)
        {
            for (int i = 0; i <= asset.Size - 1; i++)
            {
                // For an asset of Size 3 the loop calls Get with 0, 1 and 2.
                var property = asset.Get(i);
                // PrintAssetProperty has an empty body, so no output is produced for each
                // property.
                PrintAssetProperty(property);
            }
        }
        private void PrintAssetProperty(AssetProperty p)
        {
        }



        /// <summary>
        /// Each case casts with as and calls the overload chosen by the cast's static type. This
        /// relies on p.Type matching the property's actual class; otherwise the cast gives null and
        /// the overload dereferences it.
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
                // Null is returned instead of text, so a caller must handle null for nested
                // assets.
                case AssetPropertyType.APT_Asset:
                    return null;
                // These cases have no value overload and return fixed text.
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
            // Scalar values use ToString with the current culture, so 0.5 may come out as "0.5" or
            // "0,5".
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
            // The 2d value is a DoubleArray and goes through that overload, while the 3d and 4d
            // forms are first copied into a double[].
            return AssetPropertyValue(p.Value);
        }
        string AssetPropertyValue(AssetPropertyDoubleArray3d p)
        {
            // For example, values 1, 2 and 3 give "[1, 2, 3]".
            return AssetPropertyValue(p.GetValueAsDoubles().ToArray());
        }
        string AssetPropertyValue(AssetPropertyDoubleArray4d p)
        {
            return AssetPropertyValue(p.GetValueAsDoubles().ToArray());
        }
        string AssetPropertyValue(AssetPropertyDoubleMatrix44 p)
        {
            // A 4x4 matrix is flattened into one bracketed list, not printed as rows.
            return AssetPropertyValue(p.Value);
        }
        string AssetPropertyValue(DoubleArray value)
        {
            // ToArray copies the elements so string.Join can format them like the double[]
            // overload.
            return $"[{string.Join(", ", value.ToArray())}]";
        }
        string AssetPropertyValue(double[] value)
        {
            // Items are separated by a comma and a space inside square brackets, so {0.5, 2} gives
            // "[0.5, 2]".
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
            // The float list from GetValue is joined in the same bracketed form as the double
            // arrays.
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
            // The property object itself is formatted, since no value member is read here.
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
        /// Always false, so the export runs until the traversal ends.
        /// </summary>
        public bool IsCanceled()
        {
            return false;
        }
    }
}
