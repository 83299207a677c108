// Stands in for the Revit API (shared parameter files, bindings, family manager): plain stand-in reading and writing the project's shared parameter text files.
using System.Collections;

namespace Autodesk.Revit.DB
{
    public class ExternalDefinitionCreationOptions
    {
        public ExternalDefinitionCreationOptions(string name, ForgeTypeId dataType) { Name = name; DataType = dataType; }
        readonly ForgeTypeId DataType;
        public string Name { get; set; }
        public ForgeTypeId GetDataType() => DataType;
        public string Description { get; set; } = "";
        public Guid GUID { get; set; } = Guid.NewGuid();
        public bool UserModifiable { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool HideWhenNoValue { get; set; }
    }

    // A shared parameter file: "GROUP id name" and "PARAM guid name datatype category group visible description usermodifiable hidewhennovalue" lines, tab separated.
    public class DefinitionFile : APIObject
    {
        internal static readonly Dictionary<string, ForgeTypeId> Types = new Dictionary<string, ForgeTypeId>
        {
            ["YESNO"] = SpecTypeId.Boolean.YesNo, ["TEXT"] = SpecTypeId.String.Text, ["INTEGER"] = SpecTypeId.Int.Integer, ["LENGTH"] = SpecTypeId.Length,
            ["ANGLE"] = SpecTypeId.Angle, ["NUMBER"] = SpecTypeId.Number, ["ELECTRICAL_ILLUMINANCE"] = SpecTypeId.Illuminance,
            ["ELECTRICAL_TEMPERATURE"] = SpecTypeId.ElectricalTemperature, ["ELECTRICAL_POTENTIAL"] = SpecTypeId.ElectricalPotential,
            ["ELECTRICAL_LUMINANCE"] = SpecTypeId.Luminance, ["ELECTRICAL_LUMINOUS_FLUX"] = SpecTypeId.LuminousFlux, ["ELECTRICAL_WATTAGE"] = SpecTypeId.Wattage,
            ["HVAC_FACTOR"] = SpecTypeId.Factor, ["TIMEINTERVAL"] = SpecTypeId.Time, ["URL"] = SpecTypeId.String.Url, ["MATERIAL"] = SpecTypeId.Reference.Material,
            ["ELECTRICAL_CURRENT"] = SpecTypeId.Current, ["ELECTRICAL_FREQUENCY"] = SpecTypeId.ElectricalFrequency, ["ELECTRICAL_APPARENT_POWER"] = SpecTypeId.ApparentPower,
            ["ELECTRICAL_POWER"] = SpecTypeId.ElectricalPower, ["WEIGHT"] = SpecTypeId.Weight,
        };
        internal static readonly Dictionary<string, ExternalDefinition> ByGuid = new Dictionary<string, ExternalDefinition>();

        internal DefinitionFile(string filename)
        {
            Filename = filename; Groups = new DefinitionGroups(this);
            var ids = new Dictionary<string, DefinitionGroup>();
            foreach (var line in File.ReadAllLines(filename))
            {
                var f = line.Split('\t');
                if (f[0] == "GROUP" && f.Length >= 3) ids[f[1]] = Groups.Add(f[2]);
                else if (f[0] == "PARAM" && f.Length >= 6 && ids.TryGetValue(f[5], out var g))
                    g.Definitions.Add(Shared(new Guid(f[1]), f[2], Types.TryGetValue(f[3], out var t) ? t : new ForgeTypeId(f[3]), g,
                        f.Length <= 6 || f[6] == "1", f.Length > 7 ? f[7] : "", f.Length <= 8 || f[8] == "1"));
            }
        }

        // One ExternalDefinition object per GUID, as the parameters on elements compare by it.
        static ExternalDefinition Shared(Guid guid, string name, ForgeTypeId type, DefinitionGroup group, bool visible, string description, bool modifiable)
        {
            if (!ByGuid.TryGetValue(guid.ToString(), out var d))
                ByGuid[guid.ToString()] = d = new ExternalDefinition { GUID = guid, Name = name, DataType = type, Visible = visible, Description = description, UserModifiable = modifiable };
            d.OwnerGroup = group;
            return d;
        }

        public string Filename { get; }
        public DefinitionGroups Groups { get; }

        /// <summary>
        /// HideWhenNoValue is not read by the constructor and is always written as 0 here, unlike
        /// Revit, which keeps that option for each parameter in the shared parameter file.
        /// </summary>
        internal void Save()
        {
            var lines = new List<string> { "*GROUP\tID\tNAME" };
            var groups = Groups.ToList();
            lines.AddRange(groups.Select((g, i) => $"GROUP\t{i + 1}\t{g.Name}"));
            lines.Add("*PARAM\tGUID\tNAME\tDATATYPE\tDATACATEGORY\tGROUP\tVISIBLE\tDESCRIPTION\tUSERMODIFIABLE\tHIDEWHENNOVALUE");
            foreach (var (g, i) in groups.Select((g, i) => (g, i)))
                foreach (ExternalDefinition d in g.Definitions)
                    lines.Add($"PARAM\t{d.GUID}\t{d.Name}\t{Types.FirstOrDefault(t => t.Value == d.GetDataType()).Key ?? d.GetDataType().TypeId}\t\t{i + 1}\t{(d.Visible ? 1 : 0)}\t{d.Description}\t{(d.UserModifiable ? 1 : 0)}\t0");
            File.WriteAllLines(Filename, lines);
        }

        internal ExternalDefinition Create(DefinitionGroup group, ExternalDefinitionCreationOptions o)
        {
            var d = Shared(o.GUID, o.Name, o.GetDataType(), group, o.Visible, o.Description, o.UserModifiable);
            group.Definitions.Add(d);
            Save();
            return d;
        }
    }

    public class DefinitionGroups : IEnumerable<DefinitionGroup>
    {
        readonly DefinitionFile file;
        readonly List<DefinitionGroup> items = new List<DefinitionGroup>();
        internal DefinitionGroups(DefinitionFile file) { this.file = file; }
        internal DefinitionGroup Add(string name) { var g = new DefinitionGroup(file, name); items.Add(g); return g; }
        public int Size => items.Count;
        public bool IsEmpty => items.Count == 0;
        public DefinitionGroup get_Item(string name) => items.FirstOrDefault(g => g.Name == name);
        public DefinitionGroup Create(string name)
        {
            if (get_Item(name) != null) throw new Exceptions.ArgumentException("A group with this name already exists.");
            var g = Add(name); file.Save(); return g;
        }
        public IEnumerator<DefinitionGroup> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class DefinitionGroup : APIObject
    {
        internal DefinitionGroup(DefinitionFile file, string name) { Name = name; Definitions = new Definitions(file, this); }
        public string Name { get; }
        public Definitions Definitions { get; }
    }

    public class Definitions : IEnumerable<Definition>
    {
        readonly DefinitionFile file;
        readonly DefinitionGroup group;
        readonly List<Definition> items = new List<Definition>();
        internal Definitions(DefinitionFile file, DefinitionGroup group) { this.file = file; this.group = group; }
        internal void Add(Definition d) { if (!items.Contains(d)) items.Add(d); }
        public int Size => items.Count;
        public bool IsEmpty => items.Count == 0;
        public Definition get_Item(string name) => items.FirstOrDefault(d => d.Name == name);
        public bool Contains(Definition definition) => items.Contains(definition);
        public Definition Create(ExternalDefinitionCreationOptions option) => file.Create(group, option);
        public IEnumerator<Definition> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Binding : APIObject { }

    public class ElementBinding : Binding
    {
        internal ElementBinding(CategorySet categories) { Categories = categories; }
        public CategorySet Categories { get; set; }
        internal bool Covers(Element element) => element.Category != null && (this is InstanceBinding) != (element is ElementType) && Categories.Contains(element.Category);
    }

    public class InstanceBinding : ElementBinding { public InstanceBinding(CategorySet categories) : base(categories) { } }
    public class TypeBinding : ElementBinding { public TypeBinding(CategorySet categories) : base(categories) { } }

    // Project parameter bindings: every element of a bound category gets the parameter (instances or types).
    public class BindingMap : APIObject
    {
        readonly Document document;
        internal BindingMap(Document document) { this.document = document; }
        public int Size => document.Bindings.Count;
        public bool Contains(Definition key) => document.Bindings.Any(b => b.Definition == key);
        public Binding get_Item(Definition key) => document.Bindings.FirstOrDefault(b => b.Definition == key).Binding;
        public bool Insert(Definition key, Binding item) => Insert(key, item, GroupTypeId.General);
        /// <summary>
        /// The groupTypeId argument is ignored in this stub, while Revit shows the bound parameter
        /// under that group.
        /// </summary>
        public bool Insert(Definition key, Binding item, ForgeTypeId groupTypeId)
        {
            if (Contains(key)) return false;
            var entry = (key, (ElementBinding)item);
            document.CheckModifiable();
            document.Bindings.Add(entry);
            document.Changed(document.ProjectInformation, () => document.Bindings.Remove(entry));
            return true;
        }
        public bool ReInsert(Definition key, Binding item) => ReInsert(key, item, GroupTypeId.General);
        // Replaces a bound definition's binding: the elements it still covers keep their values.
        public bool ReInsert(Definition key, Binding item, ForgeTypeId groupTypeId)
        {
            int i = document.Bindings.FindIndex(b => b.Definition == key);
            if (i < 0) return Insert(key, item, groupTypeId);
            document.CheckModifiable();
            var (entry, binding) = (document.Bindings[i], (ElementBinding)item);
            document.Bindings[i] = (key, binding);
            foreach (var e in document.Elements.Where(e => !binding.Covers(e))) e.ParameterList.RemoveAll(p => p.Definition == key);
            document.Changed(document.ProjectInformation, () => document.Bindings[i] = entry);
            return true;
        }
        /// <summary>
        /// Unlike Insert and ReInsert, this calls no CheckModifiable, while Revit needs an open
        /// transaction for any change to the parameter bindings.
        /// </summary>
        public bool Remove(Definition key)
        {
            int i = document.Bindings.FindIndex(b => b.Definition == key);
            if (i < 0) return false;
            var entry = document.Bindings[i];
            document.Bindings.RemoveAt(i);
            foreach (var e in document.Elements) e.ParameterList.RemoveAll(p => p.Definition == key);
            document.Changed(document.ProjectInformation, () => document.Bindings.Insert(i, entry));
            return true;
        }
    }

    public enum ParametersOrder { Ascending, Descending }

    public class FamilyParameter : APIObject
    {
        internal FamilyParameter(Definition definition, bool isInstance) { Definition = definition; IsInstance = isInstance; }
        internal object Value;
        internal readonly List<Parameter> Associated = new List<Parameter>();
        public Definition Definition { get; internal set; }
        public bool IsInstance { get; }
        public bool IsShared => Definition is ExternalDefinition;
        public Guid GUID => (Definition as ExternalDefinition)?.GUID ?? Guid.Empty;
        public StorageType StorageType => Definition.StorageTypeOf(Value);
    }

    // Parameters of a family document; LoadFamily hands them to the family's types in the project.
    public class FamilyManager : APIObject
    {
        internal readonly List<FamilyParameter> Parameters = new List<FamilyParameter>();
        internal Document Owner;
        internal Family SourceFamily;
        public FamilyParameter get_Parameter(string name) => Parameters.FirstOrDefault(p => p.Definition.Name == name);
        public FamilyParameter get_Parameter(Definition definition) => Parameters.FirstOrDefault(p => p.Definition == definition);
        public FamilyParameter get_Parameter(Guid guid) => Parameters.FirstOrDefault(p => p.GUID == guid);
        /// <summary>
        /// groupTypeId is ignored here, while Revit places the new family parameter under that
        /// group.
        /// </summary>
        public FamilyParameter AddParameter(ExternalDefinition familyDefinition, ForgeTypeId groupTypeId, bool isInstance)
        {
            if (get_Parameter(familyDefinition) != null) throw new Exceptions.InvalidOperationException("The parameter already exists in the family.");
            var p = new FamilyParameter(familyDefinition, isInstance);
            Parameters.Add(p);
            Owner?.Changed(Owner.ProjectInformation, () => Parameters.Remove(p));
            return p;
        }
        /// <summary>
        /// groupTypeId is ignored here as well, while Revit places the replacement parameter under
        /// that group.
        /// </summary>
        public FamilyParameter ReplaceParameter(FamilyParameter currentParameter, ExternalDefinition familyDefinition, ForgeTypeId groupTypeId, bool isInstance)
        {
            int i = Parameters.IndexOf(currentParameter);
            var p = new FamilyParameter(familyDefinition, isInstance) { Value = currentParameter.Value };
            Parameters[i] = p;
            Owner?.Changed(Owner.ProjectInformation, () => Parameters[i] = currentParameter);
            return p;
        }
        public void Set(FamilyParameter familyParameter, string value) => SetValue(familyParameter, value);
        public void Set(FamilyParameter familyParameter, double value) => SetValue(familyParameter, value);
        public void Set(FamilyParameter familyParameter, int value) => SetValue(familyParameter, value);
        public void Set(FamilyParameter familyParameter, ElementId value) => SetValue(familyParameter, value);
        /// <summary>
        /// The stub keeps one value per parameter and accepts any value type. Revit instead stores
        /// a value for each family type, writes to the current type, and throws when the value does
        /// not match the parameter's storage type.
        /// </summary>
        void SetValue(FamilyParameter p, object value)
        {
            var old = p.Value; p.Value = value;
            Owner?.Changed(Owner.ProjectInformation, () => p.Value = old);
        }
        public void SortParameters(ParametersOrder order)
        {
            var sorted = order == ParametersOrder.Ascending ? Parameters.OrderBy(p => p.Definition.Name).ToList() : Parameters.OrderByDescending(p => p.Definition.Name).ToList();
            Parameters.Clear(); Parameters.AddRange(sorted);
        }
        /// <summary>
        /// A null family parameter does nothing here, while Revit takes null as a request to remove
        /// the element parameter's existing association.
        /// </summary>
        public void AssociateElementParameterToFamilyParameter(Parameter elementParameter, FamilyParameter familyParameter) => familyParameter?.Associated.Add(elementParameter);
    }
}

namespace Autodesk.Revit.Creation
{
    using Autodesk.Revit.DB;

    public class Application
    {
        public CategorySet NewCategorySet() => new CategorySet();
        public InstanceBinding NewInstanceBinding(CategorySet categorySet) => new InstanceBinding(categorySet);
        public TypeBinding NewTypeBinding(CategorySet categorySet) => new TypeBinding(categorySet);
    }

    public class Document
    {
        readonly DB.Document document;
        internal Document(DB.Document document) { this.document = document; }
        /// <summary>
        /// The structuralType argument is ignored by this and the other structural overloads in
        /// this stub, while Revit uses it to set the new instance's structural usage.
        /// </summary>
        public FamilyInstance NewFamilyInstance(XYZ location, FamilySymbol symbol, DB.Structure.StructuralType structuralType) =>
            Place(symbol, Transform.CreateTranslation(location), null, null);
        public FamilyInstance NewFamilyInstance(XYZ origin, FamilySymbol symbol, View specView) =>
            Place(symbol, Transform.CreateTranslation(origin), null, null).With(f => f.OwnerViewId = specView.Id);
        public FamilyInstance NewFamilyInstance(XYZ location, FamilySymbol symbol, Element host, DB.Structure.StructuralType structuralType) =>
            Place(symbol, Transform.CreateTranslation(location), host, null);
        public FamilyInstance NewFamilyInstance(XYZ location, FamilySymbol symbol, Level level, DB.Structure.StructuralType structuralType) =>
            Place(symbol, Transform.CreateTranslation(location), null, level);
        public FamilyInstance NewFamilyInstance(XYZ location, FamilySymbol symbol, XYZ referenceDirection, Element host, DB.Structure.StructuralType structuralType)
        {
            var x = referenceDirection.Normalize();
            var t = Transform.CreateTranslation(location); t.BasisX = x; t.BasisY = XYZ.BasisZ.CrossProduct(x).Normalize(); t.BasisZ = XYZ.BasisZ;
            return Place(symbol, t, host, null);
        }
        public FamilyInstance NewFamilyInstance(Reference reference, XYZ location, XYZ referenceDirection, FamilySymbol symbol)
        {
            var face = reference.GeometryObject as Face;
            var n = face?.ComputeNormal(face.ProjectToUV(location)) ?? XYZ.BasisZ;
            var x = referenceDirection.Normalize();
            var t = Transform.CreateTranslation(location); t.BasisZ = n; t.BasisX = x; t.BasisY = n.CrossProduct(x).Normalize();
            var fi = Place(symbol, t, document.GetElement(reference.ElementId), null);
            fi.HostFace = reference;
            return fi;
        }
        public FamilyInstance NewFamilyInstance(Face face, XYZ location, XYZ referenceDirection, FamilySymbol symbol) =>
            NewFamilyInstance(face.Reference ?? new Reference(document.ProjectInformation, face, location), location, referenceDirection, symbol);

        FamilyInstance Place(FamilySymbol symbol, Transform placement, Element host, Level level)
        {
            if (!symbol.IsActive) throw new Exceptions.ArgumentException("The symbol is not active.");
            var fi = new FamilyInstance { Name = symbol.Name, Host = host, Location = new LocationPoint { Point = placement.Origin }, Placement = placement };
            fi.Category = symbol.Category;
            fi.LevelIdValue = level?.Id ?? host?.LevelIdValue ?? ElementId.InvalidElementId;
            document.AddElement(fi, BuiltInCategory.INVALID);
            fi.Symbol = symbol;
            foreach (var (d, v) in symbol.Family?.InstanceParameters ?? new List<(Definition, object)>()) fi.AddParameter(d, v);
            return fi;
        }
    }
}
