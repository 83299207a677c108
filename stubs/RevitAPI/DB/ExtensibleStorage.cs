// Stands in for the Revit API (Autodesk.Revit.DB.ExtensibleStorage): schemas held per session, entities as field-value maps on elements.
namespace Autodesk.Revit.DB.ExtensibleStorage
{
    public enum AccessLevel { Public, Vendor, Application }
    public enum ContainerType { Simple, Array, Map }

    public class Field
    {
        internal Field(Schema schema, string name, Type valueType, ContainerType container) { Schema = schema; FieldName = name; ValueType = valueType; ContainerType = container; }
        public Schema Schema { get; }
        public string FieldName { get; }
        public Type ValueType { get; }
        public ContainerType ContainerType { get; }
        public string Documentation { get; internal set; } = "";
    }

    public class FieldBuilder
    {
        internal FieldBuilder(string name, Type type, ContainerType container) { Name = name; Type = type; Container = container; }
        internal readonly string Name; internal readonly Type Type; internal readonly ContainerType Container;
        internal string Documentation = "";
        public FieldBuilder SetDocumentation(string documentation) { Documentation = documentation; return this; }
    }

    public class Schema
    {
        static readonly Dictionary<Guid, Schema> registry = new Dictionary<Guid, Schema>();
        readonly List<Field> fields = new List<Field>();
        internal Schema(SchemaBuilder b)
        {
            GUID = b.Guid; SchemaName = b.Name; VendorId = b.Vendor; ReadAccessLevel = b.Read; WriteAccessLevel = b.Write; Documentation = b.Documentation;
            foreach (var f in b.Fields) fields.Add(new Field(this, f.Name, f.Type, f.Container) { Documentation = f.Documentation });
            registry[GUID] = this;
        }
        public Guid GUID { get; }
        public string SchemaName { get; }
        public string VendorId { get; }
        public string Documentation { get; }
        public AccessLevel ReadAccessLevel { get; }
        public AccessLevel WriteAccessLevel { get; }
        public Field GetField(string name) => fields.FirstOrDefault(f => f.FieldName == name);
        internal IEnumerable<Field> Fields => fields;
        public static Schema Lookup(Guid guid) => registry.TryGetValue(guid, out var s) ? s : null;
    }

    public class SchemaBuilder : APIObject
    {
        internal readonly Guid Guid;
        internal readonly List<FieldBuilder> Fields = new List<FieldBuilder>();
        internal string Name = "", Vendor = "", Documentation = "";
        internal AccessLevel Read, Write;
        public SchemaBuilder(Guid guid)
        {
            if (Schema.Lookup(guid) != null) throw new Exceptions.ArgumentException("A schema with this GUID already exists.");
            Guid = guid;
        }
        public SchemaBuilder SetSchemaName(string name) { Name = name; return this; }
        public SchemaBuilder SetVendorId(string vendorId) { Vendor = vendorId; return this; }
        public SchemaBuilder SetDocumentation(string documentation) { Documentation = documentation; return this; }
        public SchemaBuilder SetReadAccessLevel(AccessLevel level) { Read = level; return this; }
        public SchemaBuilder SetWriteAccessLevel(AccessLevel level) { Write = level; return this; }
        public FieldBuilder AddSimpleField(string fieldName, Type fieldType) => Add(new FieldBuilder(fieldName, fieldType, ContainerType.Simple));
        public FieldBuilder AddArrayField(string fieldName, Type fieldType) => Add(new FieldBuilder(fieldName, fieldType, ContainerType.Array));
        FieldBuilder Add(FieldBuilder f)
        {
            if (Fields.Any(x => x.Name == f.Name)) throw new Exceptions.ArgumentException("The field name is already used.");
            Fields.Add(f); return f;
        }
        public Schema Finish() => new Schema(this);
    }

    public class Entity : APIObject
    {
        readonly Dictionary<string, object> values = new Dictionary<string, object>();
        public Entity() { }
        public Entity(Schema schema) { Schema = schema; }
        public Entity(Guid schemaGuid) : this(Schema.Lookup(schemaGuid)) { }
        public Schema Schema { get; }
        public bool IsValid() => Schema != null;
        public T Get<T>(string fieldName) => Get<T>(Checked(fieldName));
        /// <summary>
        /// Neither Get nor Set checks the schema's read or write access level here. Revit refuses
        /// to read or write an entity when the schema's Vendor or Application access level excludes
        /// the calling add-in.
        /// </summary>
        public T Get<T>(Field field)
        {
            if (values.TryGetValue(field.FieldName, out var v)) return (T)v;
            if (typeof(T) == typeof(string)) return (T)(object)"";
            if (typeof(T).IsGenericType && !typeof(T).IsValueType) return (T)Activator.CreateInstance(typeof(List<>).MakeGenericType(typeof(T).GetGenericArguments()[0]));
            return default;
        }
        public void Set<T>(string fieldName, T value) => Set(Checked(fieldName), value);
        public void Set<T>(Field field, T value)
        {
            if (field.Schema != Schema) throw new Exceptions.ArgumentException("The field belongs to another schema.");
            values[field.FieldName] = value is System.Collections.IList list && !(value is string) ? Clone(list) : value;
        }
        public void Clear(Field field) => values.Remove(field.FieldName);
        Field Checked(string name) => Schema?.GetField(name) ?? throw new Exceptions.ArgumentException("No such field: " + name);
        static object Clone(System.Collections.IList list)
        {
            var copy = (System.Collections.IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(list.GetType().IsArray ? list.GetType().GetElementType() : list.GetType().GetGenericArguments()[0]));
            foreach (var x in list) copy.Add(x);
            return copy;
        }
        internal Entity Copy()
        {
            var e = new Entity(Schema);
            foreach (var kv in values) e.values[kv.Key] = kv.Value is System.Collections.IList l && !(kv.Value is string) ? Clone(l) : kv.Value;
            return e;
        }
        internal Dictionary<string, object> Values => values;
    }

    public class ExtensibleStorageFilter : ElementFilter
    {
        readonly Guid guid;
        public ExtensibleStorageFilter(Guid schemaGuid) : base(false) { guid = schemaGuid; }
        internal override bool Passes(Element e) => e.Entities.ContainsKey(guid);
    }
}
