// Stands in for the Revit API (Autodesk.Revit.DB elements, ids, categories, parameters): plain data holders over an in-memory model.
using System.Collections;
using Autodesk.Revit.DB.ExtensibleStorage;

namespace Autodesk.Revit.DB
{
    public class APIObject : IDisposable
    {
        public bool IsReadOnly { get; internal set; }
        public virtual void Dispose() { }
    }

    public class ElementId : IComparable<ElementId>, IEquatable<ElementId>
    {
        public ElementId(long id) { Value = id; }
        public ElementId(int id) { Value = id; }
        public ElementId(BuiltInCategory category) { Value = (long)category; }
        public ElementId(BuiltInParameter parameter) { Value = (long)parameter; }
        public long Value { get; }
        public static ElementId InvalidElementId { get; } = new ElementId(-1L);
        public int CompareTo(ElementId other) => Value.CompareTo(other?.Value ?? long.MinValue);
        public bool Equals(ElementId other) => other is not null && other.Value == Value;
        public override bool Equals(object obj) => Equals(obj as ElementId);
        public override int GetHashCode() => Value.GetHashCode();
        public static bool operator ==(ElementId a, ElementId b) => a is null ? b is null : a.Equals(b);
        public static bool operator !=(ElementId a, ElementId b) => !(a == b);
        public override string ToString() => Value.ToString();
    }

    public class LinkElementId
    {
        public LinkElementId(ElementId hostElementId) { HostElementId = hostElementId; LinkInstanceId = ElementId.InvalidElementId; LinkedElementId = ElementId.InvalidElementId; }
        public LinkElementId(ElementId linkInstanceId, ElementId linkedElementId) { HostElementId = ElementId.InvalidElementId; LinkInstanceId = linkInstanceId; LinkedElementId = linkedElementId; }
        public ElementId HostElementId { get; }
        public ElementId LinkInstanceId { get; }
        public ElementId LinkedElementId { get; }
    }

    public class Element : APIObject
    {
        internal List<Parameter> ParameterList = new List<Parameter>();
        internal Dictionary<Guid, Entity> Entities = new Dictionary<Guid, Entity>();
        internal Newtonsoft.Json.Linq.JObject Source;
        internal List<GeometryObject> Geometry = new List<GeometryObject>();
        internal ElementId TypeId = ElementId.InvalidElementId;
        internal ElementId LevelIdValue = ElementId.InvalidElementId;
        internal ElementId PhaseCreated = ElementId.InvalidElementId, PhaseDemolished = ElementId.InvalidElementId;
        internal HashSet<long> HiddenInViews = new HashSet<long>();
        string name = "";
        public Document Document { get; internal set; }
        public ElementId Id { get; internal set; } = ElementId.InvalidElementId;
        public string UniqueId { get; internal set; } = "";
        public virtual string Name { get => name; set { var old = name; name = value; Document?.Changed(this, () => name = old); } }
        public Category Category { get; internal set; }
        Location location;
        public Location Location { get => location; internal set { location = value; if (value != null) value.Owner = this; } }
        public ElementId GroupId { get; internal set; } = ElementId.InvalidElementId;
        public ElementId OwnerViewId { get; internal set; } = ElementId.InvalidElementId;
        public ElementId GetTypeId() => TypeId;
        public ParameterSet Parameters { get { var s = new ParameterSet(); s.Items.AddRange(AllParameters()); return s; } }
        public IList<Parameter> GetOrderedParameters() => AllParameters().ToList();
        public IList<Parameter> GetParameters(string name) => AllParameters().Where(p => p.Definition.Name == name).ToList();
        public Parameter LookupParameter(string name) => AllParameters().FirstOrDefault(p => p.Definition.Name == name);
        public Parameter get_Parameter(BuiltInParameter parameterId) => ParameterList.FirstOrDefault(p => (p.Definition as InternalDefinition)?.BuiltInParameter == parameterId);
        public Parameter get_Parameter(Guid guid) => AllParameters().FirstOrDefault(p => p.GUID == guid);
        public Parameter get_Parameter(Definition definition) => AllParameters().FirstOrDefault(p => p.Definition == definition || (definition is ExternalDefinition e && p.GUID == e.GUID) || (p.Definition.Name == definition.Name && p.Definition is InternalDefinition && definition is InternalDefinition));
        IEnumerable<Parameter> AllParameters()
        {
            Document?.ApplyBindings(this);
            return ParameterList;
        }
        internal Element Clone()
        {
            var c = (Element)MemberwiseClone();
            c.ParameterList = new List<Parameter>(); c.HiddenInViews = new HashSet<long>(HiddenInViews);
            c.Entities = Entities.ToDictionary(e => e.Key, e => e.Value.Copy());
            c.Geometry = Geometry.ToList(); c.Location = Location?.Transformed(Transform.Identity);
            return c;
        }
        internal Parameter AddParameter(Definition definition, object value)
        {
            var p = new Parameter(this, definition, value);
            ParameterList.Add(p);
            return p;
        }
        /// <summary>
        /// The view argument is ignored in this stub, which always gives the model box of all
        /// geometry points, or of the location point where there is no geometry, unlike Revit,
        /// which gives the box as shown in a non-null view.
        /// </summary>
        public BoundingBoxXYZ get_BoundingBox(View view)
        {
            var pts = Geom.Points(get_Geometry(new Options())).ToList();
            if (pts.Count == 0 && Location is LocationPoint lp) pts.Add(lp.Point);
            return BoundingBoxXYZ.Of(pts);
        }
        /// <summary>
        /// The options are ignored in this stub: detail level, view and reference computation don't
        /// change the result, unlike Revit, which builds geometry according to them.
        /// </summary>
        public GeometryElement get_Geometry(Options options) => Geometry.Count == 0 && !(this is Instance) ? null : new GeometryElement(GetGeometryObjects());
        internal virtual IEnumerable<GeometryObject> GetGeometryObjects() => Geometry;
        public GeometryObject GetGeometryObjectFromReference(Reference reference) => reference?.GeometryObject;
        // The materials of the element's faces and meshes; the stand-in paints no faces.
        public ICollection<ElementId> GetMaterialIds(bool returnPaintMaterials)
        {
            if (returnPaintMaterials) return new List<ElementId>();
            var geometry = get_Geometry(new Options());
            var ids = Geom.Solids(geometry).SelectMany(s => s.FaceList).Select(f => f.MaterialElementId)
                .Concat(geometry?.OfType<Mesh>().Select(m => m.MaterialElementId) ?? Enumerable.Empty<ElementId>());
            return ids.Where(id => id != ElementId.InvalidElementId).GroupBy(id => id.Value).Select(g => g.First()).ToList();
        }
        public ElementOnPhaseStatus GetPhaseStatus(ElementId phaseId)
        {
            int At(ElementId id) => Document.Phases.Cast<Phase>().ToList().FindIndex(p => p.Id == id);
            int now = At(phaseId), created = At(PhaseCreated), demolished = At(PhaseDemolished);
            if (PhaseCreated == ElementId.InvalidElementId) return ElementOnPhaseStatus.None;
            if (created > now) return ElementOnPhaseStatus.Future;
            if (demolished >= 0 && demolished <= now) return demolished == now ? ElementOnPhaseStatus.Demolished : ElementOnPhaseStatus.Past;
            return created == now ? ElementOnPhaseStatus.New : ElementOnPhaseStatus.Existing;
        }
        public bool IsHidden(View view) => HiddenInViews.Contains(view.Id.Value);
        public Entity GetEntity(Schema schema) => Entities.TryGetValue(schema.GUID, out var e) ? e.Copy() : new Entity();
        public void SetEntity(Entity entity)
        {
            var guid = entity.Schema.GUID; Entities.TryGetValue(guid, out var old);
            Entities[guid] = entity.Copy();
            Document?.Changed(this, () => { if (old == null) Entities.Remove(guid); else Entities[guid] = old; });
        }
        public bool DeleteEntity(Schema schema)
        {
            if (!Entities.TryGetValue(schema.GUID, out var old)) return false;
            Entities.Remove(schema.GUID);
            Document?.Changed(this, () => Entities[schema.GUID] = old);
            return true;
        }
        public static ChangeType GetChangeTypeAny() => new ChangeType("Any");
        public static ChangeType GetChangeTypeElementAddition() => new ChangeType("Addition");
        public static ChangeType GetChangeTypeElementDeletion() => new ChangeType("Deletion");
        public static ChangeType GetChangeTypeGeometry() => new ChangeType("Geometry");
        public static ChangeType GetChangeTypeParameter(ElementId parameterId) => new ChangeType("Parameter", parameterId);
        public static ChangeType GetChangeTypeParameter(Parameter parameter) => new ChangeType("Parameter", parameter.Id);
    }

    public class ElementType : Element
    {
        public string FamilyName { get; internal set; } = "";
        public virtual ElementType Duplicate(string name)
        {
            if (Document.Elements.OfType<ElementType>().Any(t => t.GetType() == GetType() && t.FamilyName == FamilyName && t.Name == name)) throw new Exceptions.ArgumentException("The name is already in use for this element type.");
            var copy = (ElementType)Document.CopyElement(this);
            copy.Name = name;
            return copy;
        }
    }

    public class ElementSet : IEnumerable<Element>
    {
        readonly List<Element> items = new List<Element>();
        public int Size => items.Count;
        public bool IsEmpty => items.Count == 0;
        public bool Insert(Element e) { if (items.Contains(e)) return false; items.Add(e); return true; }
        public IEnumerator<Element> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Category : APIObject
    {
        internal Category(Document doc, long id, string name) { Document = doc; Id = new ElementId(id); Name = name; }
        internal Document Document;
        internal readonly CategoryNameMap Subs = new CategoryNameMap();
        internal readonly HashSet<long> HiddenIn = new HashSet<long>();
        public ElementId Id { get; }
        public string Name { get; }
        public BuiltInCategory BuiltInCategory => Enum.IsDefined(typeof(BuiltInCategory), (int)Id.Value) ? (BuiltInCategory)(int)Id.Value : BuiltInCategory.INVALID;
        public Category Parent { get; internal set; }
        public CategoryNameMap SubCategories => Subs;
        public bool HasMaterialQuantities { get; internal set; }
        public Material Material { get; set; }
        public Color LineColor { get; set; } = new Color(0, 0, 0);
        public bool get_Visible(View view) => !HiddenIn.Contains(view.Id.Value);
        public void set_Visible(View view, bool visible) { if (visible) HiddenIn.Remove(view.Id.Value); else HiddenIn.Add(view.Id.Value); }
        public GraphicsStyle GetGraphicsStyle(GraphicsStyleType graphicsStyleType) => Document.GraphicsStyleOf(this, graphicsStyleType);
        public static Category GetCategory(Document document, BuiltInCategory categoryId) => document.Settings.Categories.Find((long)categoryId);
        public static Category GetCategory(Document document, ElementId categoryId) => document.Settings.Categories.Find(categoryId.Value);
    }

    public class CategoryNameMapIterator : APIObject, IEnumerator
    {
        readonly IEnumerator<Category> inner;
        internal CategoryNameMapIterator(IEnumerable<Category> items) { inner = items.GetEnumerator(); }
        public object Current => inner.Current;
        public string Key => inner.Current.Name;
        public bool MoveNext() => inner.MoveNext();
        public void Reset() => inner.Reset();
    }

    public class CategoryNameMap : APIObject, IEnumerable<Category>
    {
        internal readonly List<Category> Items = new List<Category>();
        public int Size => Items.Count;
        public bool IsEmpty => Items.Count == 0;
        public Category get_Item(string name) => Items.FirstOrDefault(c => c.Name == name);
        public bool Contains(string name) => Items.Any(c => c.Name == name);
        public CategoryNameMapIterator ForwardIterator() => new CategoryNameMapIterator(Items);
        public IEnumerator<Category> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Categories : CategoryNameMap
    {
        internal Category Find(long id) => Items.Concat(Items.SelectMany(c => c.Subs.Items)).FirstOrDefault(c => c.Id.Value == id);
        public Category get_Item(BuiltInCategory category) => Find((long)category);
        [System.Runtime.CompilerServices.IndexerName("ItemByCategory")]
        public Category this[BuiltInCategory category] => get_Item(category);
    }

    public class CategorySet : IEnumerable<Category>
    {
        readonly List<Category> items = new List<Category>();
        public bool IsEmpty => items.Count == 0;
        public int Size => items.Count;
        public bool Insert(Category c) { if (items.Any(x => x.Id == c.Id)) return false; items.Add(c); return true; }
        public bool Contains(Category c) => items.Any(x => x.Id == c.Id);
        public IEnumerator<Category> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public enum StorageType { None, Integer, Double, String, ElementId }

    public class Parameter : APIObject
    {
        object value;
        internal Parameter(Element element, Definition definition, object value)
        {
            Element = element; Definition = definition; this.value = value;
            StorageType = definition.StorageTypeOf(value);
            Id = definition is InternalDefinition i && i.BuiltInParameter != BuiltInParameter.INVALID ? new ElementId(i.BuiltInParameter) : definition.Id;
        }
        public Element Element { get; }
        public Definition Definition { get; }
        public StorageType StorageType { get; }
        public ElementId Id { get; }
        public Guid GUID => (Definition as ExternalDefinition)?.GUID ?? Guid.Empty;
        public bool IsShared => Definition is ExternalDefinition;
        public bool HasValue => value != null;
        public bool UserModifiable => !IsReadOnly;
        public double AsDouble() => value is double d ? d : value is int i ? i : 0;
        public int AsInteger() => value is int i ? i : 0;
        public string AsString() => value as string;
        public ElementId AsElementId() => value as ElementId ?? ElementId.InvalidElementId;
        /// <summary>
        /// A double is written in internal units with the invariant culture and no unit symbol, and
        /// an id as the element's name, unlike Revit, which formats the value in the document's
        /// display units.
        /// </summary>
        public string AsValueString() => value switch { null => "", double d => d.ToString(System.Globalization.CultureInfo.InvariantCulture), ElementId id => Element.Document.GetElement(id)?.Name ?? id.ToString(), _ => value.ToString() };
        public ForgeTypeId GetUnitTypeId() => Definition.GetDataType() == SpecTypeId.Length ? UnitTypeId.Feet : UnitTypeId.General;
        public bool Set(double v) => Assign(StorageType.Double, v);
        public bool Set(int v) => Assign(StorageType.Integer, v);
        public bool Set(string v) => Assign(StorageType.String, v);
        public bool Set(ElementId v) => Assign(StorageType.ElementId, v);
        bool Assign(StorageType type, object v)
        {
            // A read-only parameter or a value of the wrong storage type gives false in this stub,
            // unlike Revit, which throws InvalidOperationException for both.
            if (IsReadOnly || type != StorageType) return false;
            var old = value;
            value = v;
            Element.Document?.Changed(Element, () => value = old, Id);
            return true;
        }
    }

    public class ParameterSet : IEnumerable<Parameter>
    {
        internal readonly List<Parameter> Items = new List<Parameter>();
        public int Size => Items.Count;
        public bool IsEmpty => Items.Count == 0;
        public IEnumerator<Parameter> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class Definition : APIObject
    {
        internal ForgeTypeId DataType = SpecTypeId.String.Text, Group = GroupTypeId.General;
        internal ElementId Id = ElementId.InvalidElementId;
        public string Name { get; internal set; } = "";
        public ForgeTypeId GetDataType() => DataType;
        public ForgeTypeId GetGroupTypeId() => Group;
        internal StorageType StorageTypeOf(object value)
        {
            if (DataType == SpecTypeId.String.Text || DataType == SpecTypeId.String.Url) return StorageType.String;
            if (DataType == SpecTypeId.Boolean.YesNo || DataType == SpecTypeId.Int.Integer) return StorageType.Integer;
            if (DataType == SpecTypeId.Reference.Material) return StorageType.ElementId;
            return value switch { string => StorageType.String, int => StorageType.Integer, ElementId => StorageType.ElementId, _ => StorageType.Double };
        }
    }

    public class InternalDefinition : Definition
    {
        public BuiltInParameter BuiltInParameter { get; internal set; } = BuiltInParameter.INVALID;
        public bool Visible { get; internal set; } = true;
    }

    public class ExternalDefinition : Definition
    {
        public Guid GUID { get; internal set; }
        public bool Visible { get; internal set; } = true;
        public bool UserModifiable { get; internal set; } = true;
        public string Description { get; internal set; } = "";
        public DefinitionGroup OwnerGroup { get; internal set; }
    }

    public class ForgeTypeId : IEquatable<ForgeTypeId>
    {
        public ForgeTypeId() : this("") { }
        public ForgeTypeId(string typeId) { TypeId = typeId ?? ""; }
        public string TypeId { get; }
        public bool Empty() => TypeId.Length == 0;
        public bool Equals(ForgeTypeId other) => other is not null && other.TypeId == TypeId;
        public override bool Equals(object obj) => Equals(obj as ForgeTypeId);
        public override int GetHashCode() => TypeId.GetHashCode();
        public static bool operator ==(ForgeTypeId a, ForgeTypeId b) => a is null ? b is null : a.Equals(b);
        public static bool operator !=(ForgeTypeId a, ForgeTypeId b) => !(a == b);
        public override string ToString() => TypeId;
    }

    public static class SpecTypeId
    {
        static ForgeTypeId S(string n) => new ForgeTypeId("autodesk.spec.aec" + (n.Contains(":") ? "." : ":") + n + "-2.0.0");
        public static ForgeTypeId Number { get; } = S("number");
        public static ForgeTypeId Illuminance { get; } = S("electrical:illuminance");
        public static ForgeTypeId Length { get; } = S("length");
        public static ForgeTypeId Factor { get; } = S("hvac:factor");
        public static ForgeTypeId Luminance { get; } = S("electrical:luminance");
        public static ForgeTypeId Angle { get; } = S("angle");
        public static ForgeTypeId ElectricalTemperature { get; } = S("electrical:temperature");
        public static ForgeTypeId LuminousFlux { get; } = S("electrical:luminousFlux");
        public static ForgeTypeId ElectricalPotential { get; } = S("electrical:potential");
        public static ForgeTypeId ApparentPower { get; } = S("electrical:apparentPower");
        public static ForgeTypeId Current { get; } = S("electrical:current");
        public static ForgeTypeId Time { get; } = S("time");
        public static ForgeTypeId Weight { get; } = S("structural:weight");
        public static ForgeTypeId ElectricalFrequency { get; } = S("electrical:frequency");
        public static ForgeTypeId ElectricalPower { get; } = S("electrical:power");
        public static ForgeTypeId Wattage { get; } = S("electrical:wattage");
        public static class String
        {
            public static ForgeTypeId Text { get; } = new ForgeTypeId("autodesk.spec:spec.string-2.0.0");
            public static ForgeTypeId Url { get; } = new ForgeTypeId("autodesk.spec.string:url-2.0.0");
        }
        public static class Boolean { public static ForgeTypeId YesNo { get; } = new ForgeTypeId("autodesk.spec:spec.bool-1.0.0"); }
        public static class Int { public static ForgeTypeId Integer { get; } = new ForgeTypeId("autodesk.spec:spec.int64-2.0.0"); }
        public static class Reference { public static ForgeTypeId Material { get; } = new ForgeTypeId("autodesk.spec.aec:material-2.0.0"); }
    }

    public static class GroupTypeId
    {
        static ForgeTypeId G(string n) => new ForgeTypeId("autodesk.parameter.group:" + n + "-1.0.0");
        public static ForgeTypeId AnalysisResults { get; } = G("analysisResults");
        public static ForgeTypeId Geometry { get; } = G("geometry");
        public static ForgeTypeId IdentityData { get; } = G("identityData");
        public static ForgeTypeId LightPhotometrics { get; } = G("lightPhotometrics");
        public static ForgeTypeId ElectricalLighting { get; } = G("electricalLighting");
        public static ForgeTypeId General { get; } = G("general");
        public static ForgeTypeId Materials { get; } = G("materials");
        public static ForgeTypeId Text { get; } = G("text");
        public static ForgeTypeId Constraints { get; } = G("constraints");
    }

    public static class UnitTypeId
    {
        static ForgeTypeId U(string n) => new ForgeTypeId("autodesk.unit.unit:" + n + "-1.0.1");
        internal static ForgeTypeId General { get; } = U("general");
        public static ForgeTypeId Centimeters { get; } = U("centimeters");
        public static ForgeTypeId Feet { get; } = U("feet");
        public static ForgeTypeId FeetFractionalInches { get; } = U("feetFractionalInches");
        public static ForgeTypeId Footcandles { get; } = U("footcandles");
        public static ForgeTypeId FractionalInches { get; } = U("fractionalInches");
        public static ForgeTypeId Inches { get; } = U("inches");
        public static ForgeTypeId Lux { get; } = U("lux");
        public static ForgeTypeId Meters { get; } = U("meters");
        public static ForgeTypeId MetersCentimeters { get; } = U("metersCentimeters");
        public static ForgeTypeId Millimeters { get; } = U("millimeters");
        public static ForgeTypeId UsSurveyFeet { get; } = U("usSurveyFeet");
    }

    public static class UnitUtils
    {
        // Internal units are feet for lengths and footcandles (lm/ft2) for illuminance.
        static double Factor(ForgeTypeId unit)
        {
            // Any unit not listed here converts with a factor of 1, so the value comes back
            // unchanged, unlike Revit, which uses each unit's own scale and offset.
            if (unit == UnitTypeId.Meters || unit == UnitTypeId.MetersCentimeters) return 0.3048;
            if (unit == UnitTypeId.Centimeters) return 30.48;
            if (unit == UnitTypeId.Millimeters) return 304.8;
            if (unit == UnitTypeId.Inches || unit == UnitTypeId.FractionalInches) return 12;
            if (unit == UnitTypeId.UsSurveyFeet) return 0.999998;
            if (unit == UnitTypeId.Lux) return 1 / (0.3048 * 0.3048);
            return 1;
        }
        public static double ConvertFromInternalUnits(double value, ForgeTypeId unitTypeId) => value * Factor(unitTypeId);
        public static string GetTypeCatalogStringForUnit(ForgeTypeId unitTypeId)
        {
            var id = unitTypeId.TypeId; int a = id.LastIndexOf(':') + 1, b = id.LastIndexOf('-');
            return (b > a ? id.Substring(a, b - a) : id).ToUpperInvariant();
        }
    }

    public class FormatOptions
    {
        internal FormatOptions(ForgeTypeId unit) { unitTypeId = unit; }
        readonly ForgeTypeId unitTypeId;
        public ForgeTypeId GetUnitTypeId() => unitTypeId;
    }

    public class Units
    {
        internal readonly Dictionary<ForgeTypeId, ForgeTypeId> Map = new Dictionary<ForgeTypeId, ForgeTypeId>();
        public FormatOptions GetFormatOptions(ForgeTypeId specTypeId) => new FormatOptions(Map.TryGetValue(specTypeId, out var u) ? u : specTypeId == SpecTypeId.Length ? UnitTypeId.Feet : specTypeId == SpecTypeId.Illuminance ? UnitTypeId.Footcandles : UnitTypeId.General);
    }

    public class Color
    {
        public Color(byte red, byte green, byte blue) { Red = red; Green = green; Blue = blue; }
        public byte Red { get; set; }
        public byte Green { get; set; }
        public byte Blue { get; set; }
        /// <summary>
        /// Every color counts as valid in this stub, unlike Revit, where IsValid is false for a
        /// color that holds no valid value.
        /// </summary>
        public bool IsValid => true;
    }

    public abstract class Location : APIObject
    {
        internal Element Owner;
        public bool Move(XYZ translation)
        {
            if (Owner == null) return false;
            ElementTransformUtils.Apply(Owner, Transform.CreateTranslation(translation));
            return true;
        }
        internal abstract Location Transformed(Transform t);
    }

    public class LocationPoint : Location
    {
        public XYZ Point { get; set; }
        public double Rotation { get; internal set; }
        internal override Location Transformed(Transform t) => new LocationPoint { Point = t.OfPoint(Point), Rotation = Rotation + Math.Atan2(t.BasisX.Y, t.BasisX.X) };
    }

    public class LocationCurve : Location
    {
        public Curve Curve { get; set; }
        internal override Location Transformed(Transform t) => new LocationCurve { Curve = Curve.CreateTransformed(t) };
    }

    public class Reference : APIObject
    {
        public Reference(Element element) { ElementId = element.Id; Element = element; }
        internal Reference(Element element, GeometryObject obj, XYZ point, ElementId linkedElementId = null) : this(element) { GeometryObject = obj; GlobalPoint = point; LinkedElementId = linkedElementId ?? ElementId.InvalidElementId; }
        internal Element Element;
        internal GeometryObject GeometryObject;
        public ElementId ElementId { get; }
        public ElementId LinkedElementId { get; internal set; } = ElementId.InvalidElementId;
        public XYZ GlobalPoint { get; internal set; }
        public UV UVPoint { get; internal set; }
    }

    public enum ElementOnPhaseStatus { None, Past, Existing, Demolished, New, Temporary, Future }

    public class ChangeType
    {
        internal ChangeType(string kind, ElementId parameter = null) { Kind = kind; ParameterId = parameter; }
        internal string Kind { get; }
        internal ElementId ParameterId { get; }
    }
}
