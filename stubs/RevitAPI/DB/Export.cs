// Stands in for the Revit API (CustomExporter and render nodes, ReferenceIntersector, Visual assets, Lighting enums): walks and ray-casts the stand-in model's geometry.
using System.Collections;
using Autodesk.Revit.DB.Visual;

namespace Autodesk.Revit.DB
{
    /// <summary>
    /// Mimics Revit's export and ray-casting classes on this model. CustomExporter walks each 3D
    /// view's elements, recursing into instances and linked documents, and feeds faces, materials,
    /// lights and triangle meshes to an IExportContext in begin/end pairs. ReferenceIntersector
    /// triangulates solid faces and returns ray hits sorted by distance. The asset classes hold
    /// named, typed values.
    /// </summary>
    public enum RenderNodeAction { Proceed, Skip }

    public abstract class RenderNode : APIObject
    {
        public string NodeName { get; internal set; } = "";
    }

    public class ViewNode : RenderNode
    {
        internal ViewNode(View view) { ViewId = view.Id; NodeName = view.Name; }
        public ElementId ViewId { get; }
    }

    public class GroupNode : RenderNode
    {
        internal Transform Transform = Transform.Identity;
        public Transform GetTransform() => new Transform(Transform);
    }

    public class SymbolGeometryId { internal SymbolGeometryId(ElementId id) { SymbolId = id; } public ElementId SymbolId { get; } }

    public class InstanceNode : GroupNode
    {
        internal ElementId Symbol;
        public SymbolGeometryId GetSymbolGeometryId() => new SymbolGeometryId(Symbol);
    }

    public class LinkNode : GroupNode
    {
        internal Document LinkDocument;
        public Document GetDocument() => LinkDocument;
    }

    public class ContentNode : RenderNode
    {
        internal Transform Transform = Transform.Identity;
        internal Asset Asset = new Asset("");
        public Transform GetTransform() => new Transform(Transform);
        public Asset GetAsset() => Asset;
    }

    public class LightNode : ContentNode { internal ElementId Symbol; public ElementId SymbolId => Symbol; }
    public class RPCNode : ContentNode { }

    public class FaceNode : RenderNode
    {
        readonly Face face;
        internal FaceNode(Face face) { this.face = face; }
        public Face GetFace() => face;
    }

    public class MaterialNode : RenderNode
    {
        internal MaterialNode(Document doc, ElementId id)
        {
            MaterialId = id;
            var m = doc.GetElement(id) as Material;
            Color = m?.Color ?? new Color(128, 128, 128); Transparency = (m?.Transparency ?? 0) / 100.0; NodeName = m?.Name ?? "";
        }
        public ElementId MaterialId { get; }
        public Color Color { get; }
        public double Transparency { get; }
    }

    public class PolymeshFacet
    {
        internal PolymeshFacet(int v1, int v2, int v3) { V1 = v1; V2 = v2; V3 = v3; }
        public int V1 { get; }
        public int V2 { get; }
        public int V3 { get; }
        public IList<int> GetVertices() => new List<int> { V1, V2, V3 };
    }

    public class PolymeshTopology : APIObject
    {
        readonly Mesh mesh;
        readonly XYZ normal;
        /// <summary>
        /// The normal is stored but never exposed, and only GetPoints and GetFacets are offered,
        /// whereas Revit's PolymeshTopology also gives normals and UVs.
        /// </summary>
        internal PolymeshTopology(Mesh mesh, XYZ normal) { this.mesh = mesh; this.normal = normal; }
        public IList<XYZ> GetPoints() => mesh.Points.ToList();
        public IList<PolymeshFacet> GetFacets() => mesh.Tris.Select(t => new PolymeshFacet(t[0], t[1], t[2])).ToList();
    }

    public interface IExportContext
    {
        bool Start();
        void Finish();
        bool IsCanceled();
        RenderNodeAction OnViewBegin(ViewNode node);
        void OnViewEnd(ElementId elementId);
        RenderNodeAction OnElementBegin(ElementId elementId);
        void OnElementEnd(ElementId elementId);
        RenderNodeAction OnInstanceBegin(InstanceNode node);
        void OnInstanceEnd(InstanceNode node);
        RenderNodeAction OnLinkBegin(LinkNode node);
        void OnLinkEnd(LinkNode node);
        RenderNodeAction OnFaceBegin(FaceNode node);
        void OnFaceEnd(FaceNode node);
        void OnRPC(RPCNode node);
        void OnLight(LightNode node);
        void OnMaterial(MaterialNode node);
        void OnPolymesh(PolymeshTopology node);
    }

    // Walks the elements a 3D view shows (and the elements of linked documents) and hands their faces to the context.
    public class CustomExporter : APIObject
    {
        readonly Document document;
        readonly IExportContext context;
        ElementId currentMaterial;
        public CustomExporter(Document document, IExportContext context) { this.document = document; this.context = context; }
        public void Export(View view) => Export(new List<ElementId> { view.Id });
        public void Export(IList<ElementId> viewIds)
        {
            if (!context.Start()) return;
            foreach (var view in viewIds.Select(document.GetElement).OfType<View3D>())
            {
                if (context.IsCanceled()) break;
                if (context.OnViewBegin(new ViewNode(view)) == RenderNodeAction.Proceed)
                    ExportElements(document, new FilteredElementCollector(document, view.Id).ToElements());
                context.OnViewEnd(view.Id);
            }
            context.Finish();
        }

        void ExportElements(Document doc, IEnumerable<Element> elements)
        {
            foreach (var e in elements)
            {
                if (context.IsCanceled()) return;
                var geometry = e is RevitLinkInstance ? null : e.get_Geometry(new Options());
                if (geometry == null && !(e is RevitLinkInstance)) continue;
                currentMaterial = null;
                if (context.OnElementBegin(e.Id) == RenderNodeAction.Proceed)
                {
                    if (e is RevitLinkInstance link && link.LinkDocument != null)
                    {
                        var node = new LinkNode { LinkDocument = link.LinkDocument, Transform = link.GetTransform(), NodeName = link.Name };
                        if (context.OnLinkBegin(node) == RenderNodeAction.Proceed)
                            ExportElements(link.LinkDocument, link.LinkDocument.Elements.Where(x => !(x is View) && !(x is ElementType)).ToList());
                        context.OnLinkEnd(node);
                    }
                    else ExportGeometry(doc, e, geometry);
                }
                context.OnElementEnd(e.Id);
            }
        }

        void ExportGeometry(Document doc, Element element, GeometryElement geometry)
        {
            foreach (var o in geometry)
            {
                switch (o)
                {
                    case GeometryInstance gi:
                        var node = new InstanceNode { Transform = gi.Transform, Symbol = gi.SymbolId, NodeName = element.Name };
                        if (context.OnInstanceBegin(node) == RenderNodeAction.Proceed)
                        {
                            if (element.Category?.Id.Value == (long)BuiltInCategory.OST_LightingFixtures)
                                context.OnLight(new LightNode { Symbol = gi.SymbolId, NodeName = element.Name, Asset = LightAsset(element) });
                            ExportGeometry(doc, element, gi.GetSymbolGeometry());
                        }
                        context.OnInstanceEnd(node);
                        break;
                    case Solid s:
                        foreach (var f in s.Faces)
                        {
                            Material(doc, f.MaterialElementId);
                            // This stub calls OnFaceBegin and OnFaceEnd for every face, and the
                            // end call gets a new node rather than the begin node, whereas Revit
                            // raises these face callbacks only when the exporter's
                            // IncludeGeometricObjects is set.
                            if (context.OnFaceBegin(new FaceNode(f)) == RenderNodeAction.Proceed)
                                context.OnPolymesh(new PolymeshTopology(f.Triangulate(), f.ComputeNormal(UV.Zero)));
                            context.OnFaceEnd(new FaceNode(f));
                        }
                        break;
                    case Mesh m:
                        Material(doc, m.MaterialElementId);
                        context.OnPolymesh(new PolymeshTopology(m, XYZ.BasisZ));
                        break;
                }
            }
        }

        void Material(Document doc, ElementId id)
        {
            if (currentMaterial == id) return;
            currentMaterial = id;
            context.OnMaterial(new MaterialNode(doc, id));
        }

        // The light's parameters by name; the photometric web file and its cache, the filter colour (red, green, blue, alpha from 0 to 1), and the temperature, loss factor, wattage and efficacy in display units also under the names of a light asset.
        static Asset LightAsset(Element e)
        {
            var a = new Asset("Light");
            foreach (var p in e.Parameters.Concat((e as FamilyInstance)?.Symbol?.Parameters ?? Enumerable.Empty<Parameter>()))
                if (p.HasValue) a.Items.Add(p.StorageType == StorageType.Double ? new AssetPropertyDouble(p.Definition.Name, p.AsDouble()) : (AssetProperty)new AssetPropertyString(p.Definition.Name, p.AsValueString()));
            var symbol = (e as FamilyInstance)?.Symbol;
            foreach (var (name, id) in new[] { ("Initial Color Temperature", BuiltInParameter.ELEM_LIGHT_TEMPERATURE), ("Light Loss Factor", BuiltInParameter.ELEM_LIGHT_LLF), ("Wattage", BuiltInParameter.ELEM_LIGHT_INTENSITY_WATTS), ("Efficacy", BuiltInParameter.ELEM_LIGHT_INTENSITY_EFFICACY) })
                if (symbol?.get_Parameter(id) is Parameter p && p.HasValue) a.Items.Add(new AssetPropertyDouble(name, UnitUtils.ConvertFromInternalUnits(p.AsDouble(), p.GetUnitTypeId())));
            if (symbol?.get_Parameter(BuiltInParameter.ELEM_LIGHT_COLOR) is Parameter c && c.HasValue) a.Items.Add(new AssetPropertyDoubleArray4d("Filter Color", new[] { (c.AsInteger() & 0xFF) / 255.0, (c.AsInteger() >> 8 & 0xFF) / 255.0, (c.AsInteger() >> 16 & 0xFF) / 255.0, 1 }));
            if (symbol?.get_Parameter(BuiltInParameter.FILE_PATH_PARAM)?.AsString() is string file) a.Items.Add(new AssetPropertyString("Photometric Web File", file));
            if (symbol?.get_Parameter(BuiltInParameter.ELEM_LIGHT_PHOTOMETRIC_WEB_CACHE)?.AsString() is string cache) a.Items.Add(new AssetPropertyString("Photometric Web Cache", cache));
            return a;
        }
    }

    public enum FindReferenceTarget { Element, Mesh, Edge, Curve, CurveElement, Face, All }

    public class ReferenceWithContext : APIObject
    {
        readonly Reference reference;
        internal ReferenceWithContext(Reference reference, double proximity, Transform instanceTransform) { this.reference = reference; Proximity = proximity; this.instanceTransform = instanceTransform; }
        /// <summary>
        /// The instance transform is kept but never exposed, whereas Revit's ReferenceWithContext
        /// returns it from GetInstanceTransform.
        /// </summary>
        readonly Transform instanceTransform;
        public double Proximity { get; }
        public Reference GetReference() => reference;
    }

    // Casts rays against the triangulated faces of the elements the 3D view shows (target ids or filter applied).
    public class ReferenceIntersector : APIObject
    {
        readonly View3D view;
        readonly Func<Element, bool> target;
        public ReferenceIntersector(View3D view3d) : this(e => true, FindReferenceTarget.All, view3d) { }
        public ReferenceIntersector(ElementId targetElementId, FindReferenceTarget targetType, View3D view3d) : this(e => e.Id == targetElementId, targetType, view3d) { }
        public ReferenceIntersector(ICollection<ElementId> targetElementIds, FindReferenceTarget targetType, View3D view3d) : this(Ids(targetElementIds), targetType, view3d) { }
        public ReferenceIntersector(ElementFilter filter, FindReferenceTarget targetType, View3D view3d) : this(filter.PassesFilter, targetType, view3d) { }
        ReferenceIntersector(Func<Element, bool> target, FindReferenceTarget targetType, View3D view3d) { this.target = target; TargetType = targetType; view = view3d; }
        static Func<Element, bool> Ids(ICollection<ElementId> ids) { var set = new HashSet<ElementId>(ids); return e => set.Contains(e.Id); }
        public FindReferenceTarget TargetType { get; set; }
        public bool FindReferencesInRevitLinks { get; set; }

        public IList<ReferenceWithContext> Find(XYZ origin, XYZ direction)
        {
            var dir = direction.Normalize();
            var hits = new List<ReferenceWithContext>();
            foreach (var e in new FilteredElementCollector(view.Document, view.Id))
            {
                if (e is RevitLinkInstance link)
                {
                    if (!FindReferencesInRevitLinks || link.LinkDocument == null) continue;
                    var t = link.GetTransform(); var inv = t.Inverse;
                    foreach (var le in link.LinkDocument.Elements.Where(x => !(x is View) && !(x is ElementType) && target(x)))
                        Cast(le, inv.OfPoint(origin), inv.OfVector(dir), t, (face, p) => new Reference(link, face, t.OfPoint(p), le.Id), hits);
                }
                else if (target(e)) Cast(e, origin, dir, Transform.Identity, (face, p) => new Reference(e, face, p), hits);
            }
            return hits.OrderBy(h => h.Proximity).ToList();
        }

        public ReferenceWithContext FindNearest(XYZ origin, XYZ direction) => Find(origin, direction).FirstOrDefault();

        void Cast(Element e, XYZ o, XYZ d, Transform t, Func<GeometryObject, XYZ, Reference> make, List<ReferenceWithContext> hits)
        {
            var geometry = e.get_Geometry(new Options());
            if (geometry == null) return;
            // TargetType filters only for CurveElement here, and every other value, Element and
            // Edge included, still yields face references, whereas Revit returns references of the
            // requested kind.
            if (TargetType == FindReferenceTarget.CurveElement && !(e is CurveElement)) return;
            foreach (var face in Geom.Solids(geometry).SelectMany(s => s.Faces))
            {
                var m = face.Triangulate();
                foreach (var tri in m.Tris)
                {
                    var h = Geom.RayTriangle(o, d, m.Points[tri[0]], m.Points[tri[1]], m.Points[tri[2]]);
                    if (h > 0)
                    {
                        var p = o + d * h;
                        var r = make(face, p); r.UVPoint = face.ProjectToUV(p);
                        hits.Add(new ReferenceWithContext(r, h, t));
                        break;
                    }
                }
            }
        }
    }
}

namespace Autodesk.Revit.DB.Visual
{
    public enum AssetPropertyType { APT_Unknown, APT_Boolean, APT_Enum, APT_Integer, APT_Float, APT_Double, APT_DoubleArray2d, APT_DoubleArray3d, APT_DoubleArray4d, APT_DoubleMatrix44, APT_String, APT_Time, APT_Distance, APT_Asset, APT_Reference, APT_Int64, APT_UInt64, APT_List, APT_FloatArray, APT_Properties }

    public class DoubleArray : IEnumerable<double>
    {
        internal DoubleArray(IEnumerable<double> values) { items = values.ToList(); }
        readonly List<double> items;
        public int Size => items.Count;
        public double get_Item(int index) => items[index];
        public IEnumerator<double> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class AssetProperty : APIObject
    {
        internal AssetProperty(string name, AssetPropertyType type) { Name = name; Type = type; }
        public string Name { get; }
        public AssetPropertyType Type { get; }
    }

    public class AssetProperties : AssetProperty
    {
        internal AssetProperties(string name, AssetPropertyType type) : base(name, type) { }
        internal readonly List<AssetProperty> Items = new List<AssetProperty>();
        public int Size => Items.Count;
        public AssetProperty Get(int index) => Items[index];
    }

    public class Asset : AssetProperties { internal Asset(string name) : base(name, AssetPropertyType.APT_Asset) { } }

    public class AssetPropertyBoolean : AssetProperty { internal AssetPropertyBoolean(string n, bool v) : base(n, AssetPropertyType.APT_Boolean) { Value = v; } public bool Value { get; } }
    public class AssetPropertyDouble : AssetProperty
    {
        internal AssetPropertyDouble(string n, double v) : this(n, v, AssetPropertyType.APT_Double) { }
        internal AssetPropertyDouble(string n, double v, AssetPropertyType t) : base(n, t) { Value = v; }
        public double Value { get; }
    }
    public class AssetPropertyDistance : AssetPropertyDouble { internal AssetPropertyDistance(string n, double v) : base(n, v, AssetPropertyType.APT_Distance) { } }
    public class AssetPropertyDoubleArray2d : AssetProperty { internal AssetPropertyDoubleArray2d(string n, double[] v) : base(n, AssetPropertyType.APT_DoubleArray2d) { Value = new DoubleArray(v); } public DoubleArray Value { get; } }
    public class AssetPropertyDoubleArray3d : AssetProperty { readonly double[] v; internal AssetPropertyDoubleArray3d(string n, double[] v) : base(n, AssetPropertyType.APT_DoubleArray3d) { this.v = v; } public IList<double> GetValueAsDoubles() => v.ToList(); }
    public class AssetPropertyDoubleArray4d : AssetProperty { readonly double[] v; internal AssetPropertyDoubleArray4d(string n, double[] v) : base(n, AssetPropertyType.APT_DoubleArray4d) { this.v = v; } public IList<double> GetValueAsDoubles() => v.ToList(); }
    public class AssetPropertyDoubleMatrix44 : AssetProperty { internal AssetPropertyDoubleMatrix44(string n, double[] v) : base(n, AssetPropertyType.APT_DoubleMatrix44) { Value = new DoubleArray(v); } public DoubleArray Value { get; } }
    public class AssetPropertyEnum : AssetProperty { internal AssetPropertyEnum(string n, int v) : base(n, AssetPropertyType.APT_Enum) { Value = v; } public int Value { get; } }
    public class AssetPropertyFloat : AssetProperty { internal AssetPropertyFloat(string n, float v) : base(n, AssetPropertyType.APT_Float) { Value = v; } public float Value { get; } }
    public class AssetPropertyFloatArray : AssetProperty { readonly float[] v; internal AssetPropertyFloatArray(string n, float[] v) : base(n, AssetPropertyType.APT_FloatArray) { this.v = v; } public IList<float> GetValue() => v.ToList(); }
    public class AssetPropertyInt64 : AssetProperty { internal AssetPropertyInt64(string n, long v) : base(n, AssetPropertyType.APT_Int64) { Value = v; } public long Value { get; } }
    public class AssetPropertyInteger : AssetProperty { internal AssetPropertyInteger(string n, int v) : base(n, AssetPropertyType.APT_Integer) { Value = v; } public int Value { get; } }
    public class AssetPropertyList : AssetProperty { readonly List<AssetProperty> v; internal AssetPropertyList(string n, IEnumerable<AssetProperty> v) : base(n, AssetPropertyType.APT_List) { this.v = v.ToList(); } public IList<AssetProperty> GetValue() => v; }
    public class AssetPropertyReference : AssetProperties { internal AssetPropertyReference(string n) : base(n, AssetPropertyType.APT_Reference) { } }
    public class AssetPropertyString : AssetProperty { internal AssetPropertyString(string n, string v) : base(n, AssetPropertyType.APT_String) { Value = v; } public string Value { get; } }
    public class AssetPropertyTime : AssetProperty { internal AssetPropertyTime(string n, DateTime v) : base(n, AssetPropertyType.APT_Time) { Value = v; } public DateTime Value { get; } }
    public class AssetPropertyUInt64 : AssetProperty { internal AssetPropertyUInt64(string n, ulong v) : base(n, AssetPropertyType.APT_UInt64) { Value = v; } public ulong Value { get; } }
}

namespace Autodesk.Revit.DB.Lighting
{
    public enum LightShapeStyle { Point, Line, Rectangle, Circle }
    public enum LightDistributionStyle { Spherical, Hemispherical, Spot, PhotometricWeb }
    public enum ColorPreset { Custom, Incandescent, Halogen, Fluorescent }

    public enum LightDimmingColor { None, Incandescent }
}
