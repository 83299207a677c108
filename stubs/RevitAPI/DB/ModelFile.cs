// Stands in for the Revit API's model files: reads and writes the stand-in's own JSON model format (see MODEL.md), building elements and their solids.
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB.Mechanical;
using Newtonsoft.Json.Linq;

namespace Autodesk.Revit.DB
{
    internal static class ModelFile
    {
        static readonly Dictionary<string, (Type Type, BuiltInCategory Category)> Classes = new Dictionary<string, (Type, BuiltInCategory)>
        {
            ["Level"] = (typeof(Level), BuiltInCategory.OST_Levels), ["Phase"] = (typeof(Phase), BuiltInCategory.INVALID),
            ["Material"] = (typeof(Material), BuiltInCategory.OST_Materials), ["Family"] = (typeof(Family), BuiltInCategory.INVALID),
            ["FamilySymbol"] = (typeof(FamilySymbol), BuiltInCategory.INVALID), ["FamilyInstance"] = (typeof(FamilyInstance), BuiltInCategory.INVALID),
            ["Wall"] = (typeof(Wall), BuiltInCategory.OST_Walls), ["Floor"] = (typeof(Floor), BuiltInCategory.OST_Floors),
            ["Ceiling"] = (typeof(Ceiling), BuiltInCategory.OST_Ceilings), ["RoofBase"] = (typeof(RoofBase), BuiltInCategory.OST_Roofs),
            ["Room"] = (typeof(Room), BuiltInCategory.OST_Rooms), ["Space"] = (typeof(Space), BuiltInCategory.OST_MEPSpaces), ["Area"] = (typeof(Area), BuiltInCategory.OST_Areas),
            ["View3D"] = (typeof(View3D), BuiltInCategory.OST_Views), ["ViewPlan"] = (typeof(ViewPlan), BuiltInCategory.OST_Views),
            ["ViewSheet"] = (typeof(ViewSheet), BuiltInCategory.OST_Views), ["FilledRegion"] = (typeof(FilledRegion), BuiltInCategory.OST_DetailComponents),
            ["RevitLinkInstance"] = (typeof(RevitLinkInstance), BuiltInCategory.OST_RvtLinks), ["Element"] = (typeof(Element), BuiltInCategory.OST_GenericModel),
            ["TextNoteType"] = (typeof(TextNoteType), BuiltInCategory.INVALID), ["ViewFamilyType"] = (typeof(ViewFamilyType), BuiltInCategory.INVALID),
            ["ViewDrafting"] = (typeof(ViewDrafting), BuiltInCategory.OST_Views),
            ["Stairs"] = (typeof(Stairs), BuiltInCategory.OST_Stairs), ["DataStorage"] = (typeof(ExtensibleStorage.DataStorage), BuiltInCategory.INVALID),
        };

        internal static Document Load(Application app, string path)
        {
            var json = JObject.Parse(File.ReadAllText(path));
            var doc = new Document(app, (string)json["title"] ?? Path.GetFileNameWithoutExtension(path), Path.GetFullPath(path)) { Loading = true, IsFamilyDocument = (bool?)json["familyDocument"] ?? false };
            var definitions = new Dictionary<string, Definition>();
            var items = ((JArray)json["elements"] ?? new JArray()).Cast<JObject>().ToList();
            var made = items.Select(o => (Json: o, Element: Create(doc, o))).ToList();
            foreach (var (o, e) in made) Fill(doc, o, e, definitions, Path.GetDirectoryName(Path.GetFullPath(path)));
            foreach (var b in (json["bindings"] ?? new JArray()).Cast<JObject>())
            {
                var categories = new CategorySet();
                foreach (var c in b["categories"]) categories.Insert(doc.Settings.Categories.get_Item((BuiltInCategory)Enum.Parse(typeof(BuiltInCategory), (string)c)));
                doc.Bindings.Add((Definition((string)b["name"], b, definitions), (bool)b["instance"] ? new InstanceBinding(categories) : new TypeBinding(categories)));
            }
            doc.ActiveView = doc.GetElement(new ElementId((long?)json["activeView"] ?? -1)) as View ?? doc.Elements.OfType<View3D>().FirstOrDefault();
            doc.Loading = false;
            return doc;
        }

        static Element Create(Document doc, JObject o)
        {
            var cls = (string)o["class"] ?? "Element";
            if (!Classes.TryGetValue(cls, out var c)) throw new Exceptions.FileAccessException("Unknown element class " + cls + " in the model file.");
            var e = (Element)Activator.CreateInstance(c.Type, true);
            e.Name = (string)o["name"] ?? cls;
            e.Source = o;
            var category = (string)o["category"] is string name ? (BuiltInCategory)Enum.Parse(typeof(BuiltInCategory), name) : c.Category;
            doc.AddElement(e, category, (long?)o["id"] ?? 0);
            e.UniqueId = (string)o["uniqueId"] ?? e.UniqueId;
            return e;
        }

        static ElementId Id(JToken t) => t == null ? ElementId.InvalidElementId : new ElementId((long)t);
        static XYZ Xyz(JToken t, double z = 0) => t == null ? null : new XYZ((double)t[0], (double)t[1], t.Count() > 2 ? (double)t[2] : z);
        static List<XYZ> Loop(JToken t, double z) => t.Select(p => Xyz(p, z)).ToList();
        static CurveLoop Curves(List<XYZ> pts) => CurveLoop.Create(pts.Select((p, i) => (Curve)Line.CreateBound(p, pts[(i + 1) % pts.Count])).ToList());

        static void Fill(Document doc, JObject o, Element e, Dictionary<string, Definition> definitions, string folder)
        {
            e.LevelIdValue = Id(o["level"]);
            // Every model element and model view has a phase, as in Revit: one the file gives none has the document's last phase, the phase of new views.
            var lastPhase = doc.Phases.Cast<Phase>().LastOrDefault();
            e.PhaseCreated = o["phaseCreated"] == null && (e is HostObject or FamilyInstance or Stairs || e.GetType() == typeof(Element)) ? lastPhase?.Id ?? ElementId.InvalidElementId : Id(o["phaseCreated"]);
            e.PhaseDemolished = Id(o["phaseDemolished"]);
            foreach (var v in o["hiddenIn"] ?? new JArray()) e.HiddenInViews.Add((long)v);
            var level = doc.GetElement(e.LevelIdValue) as Level;
            double z0 = (level?.Elevation ?? 0) + ((double?)o["offset"] ?? 0);
            var material = Id(o["material"]);
            switch (e)
            {
                case Level l: l.Elevation = (double?)o["elevation"] ?? 0; break;
                case ViewFamilyType vt: vt.ViewFamily = (ViewFamily)Enum.Parse(typeof(ViewFamily), (string)o["viewFamily"] ?? "Invalid"); break;
                case Material m:
                    if (o["color"] is JArray rgb) m.Color = new Color((byte)rgb[0], (byte)rgb[1], (byte)rgb[2]);
                    m.Transparency = (int?)o["transparency"] ?? 0;
                    break;
                case Family f:
                    f.FamilyCategory = e.Category;
                    f.Hosting = (string)o["hosting"] is string h ? (FamilyHostingBehavior)Enum.Parse(typeof(FamilyHostingBehavior), h) : FamilyHostingBehavior.None;
                    foreach (var sub in o["subcategories"] ?? new JArray())
                        if (!f.FamilyCategory.Subs.Contains((string)sub)) f.FamilyCategory.Subs.Items.Add(new Category(doc, doc.NextId().Value, (string)sub) { Parent = f.FamilyCategory });
                    foreach (var p in (o["instanceParameters"] as JObject)?.Properties() ?? Enumerable.Empty<JProperty>())
                        f.InstanceParameters.Add((Definition(p.Name, p.Value, definitions), Value(p.Value is JObject v && v["value"] != null ? v["value"] : p.Value)));
                    break;
                case FamilySymbol s:
                    s.Family = (Family)doc.GetElement(Id(o["family"]));
                    s.Category = s.Family.FamilyCategory; s.FamilyName = s.Family.Name;
                    if (o["box"] is JArray box)
                    {
                        double dx = (double)box[0] / 2, dy = (double)box[1] / 2, dz = (double)box[2];
                        s.Geometry.Add(GeometryCreationUtilities.CreateExtrusionGeometry(new[] { Curves(new List<XYZ> { new XYZ(-dx, -dy, -dz), new XYZ(dx, -dy, -dz), new XYZ(dx, dy, -dz), new XYZ(-dx, dy, -dz) }) }, XYZ.BasisZ, dz, new SolidOptions(material, ElementId.InvalidElementId)));
                    }
                    break;
                case FamilyInstance fi:
                    var symbol = (FamilySymbol)doc.GetElement(Id(o["symbol"]));
                    var at = Xyz(o["point"], z0);
                    fi.Placement = Transform.CreateRotationAtPoint(XYZ.BasisZ, ((double?)o["rotation"] ?? 0) * Math.PI / 180, XYZ.Zero);
                    fi.Placement.Origin = at;
                    fi.Location = new LocationPoint { Point = at, Rotation = ((double?)o["rotation"] ?? 0) * Math.PI / 180 };
                    fi.Symbol = symbol; fi.Category = symbol.Category;
                    foreach (var (d, v) in symbol.Family.InstanceParameters) fi.AddParameter(d, v);
                    fi.Host = doc.GetElement(Id(o["host"]));
                    break;
                case Wall w:
                    var a = Xyz(o["line"][0], z0); var b = Xyz(o["line"][1], z0);
                    double width = (double?)o["width"] ?? 0.5, height = (double?)o["height"] ?? 10;
                    var n = XYZ.BasisZ.CrossProduct(b - a).Normalize() * (width / 2);
                    w.Width = width; w.Orientation = n.Normalize(); w.Location = new LocationCurve { Curve = Line.CreateBound(a, b) };
                    w.Geometry.Add(GeometryCreationUtilities.CreateExtrusionGeometry(new[] { Curves(new List<XYZ> { a - n, b - n, b + n, a + n }) }, XYZ.BasisZ, height, new SolidOptions(material, ElementId.InvalidElementId)));
                    break;
                case SpatialElement se:
                    se.Boundary.Add(Curves(Loop(o["boundary"], z0)));
                    foreach (var hole in o["holes"] ?? new JArray()) se.Boundary.Add(Curves(Loop(hole, z0)));
                    if (o["boundaryElements"] is JArray be) se.BoundingElements.Add(be.Select(Id).ToList());
                    se.Height = (double?)o["height"] ?? 8; se.Number = (string)o["number"] ?? "";
                    break;
                case HostObject slab:
                    double thickness = (double?)o["thickness"] ?? 1;
                    var loops = new[] { o["boundary"] }.Concat(o["holes"] ?? new JArray()).Select(t => Curves(Loop(t, z0))).ToList();
                    slab.Geometry.Add(GeometryCreationUtilities.CreateExtrusionGeometry(loops, slab is Floor ? -XYZ.BasisZ : XYZ.BasisZ, thickness, new SolidOptions(material, ElementId.InvalidElementId)));
                    break;
                case FilledRegion fr:
                    fr.Loops.Add(Curves(Loop(o["boundary"], z0)));
                    fr.OwnerViewId = Id(o["view"]);
                    break;
                case ViewSheet sheet:
                    sheet.ViewType = ViewType.DrawingSheet; sheet.SheetNumber = (string)o["sheetNumber"] ?? "";
                    sheet.Placed = (o["views"] ?? new JArray()).Select(Id).ToList();
                    break;
                case ViewDrafting drafting: drafting.ViewType = ViewType.DraftingView; break;
                case ViewPlan plan:
                    plan.ViewType = (string)o["viewType"] == "CeilingPlan" ? ViewType.CeilingPlan : ViewType.FloorPlan;
                    plan.GenLevelId = e.LevelIdValue; plan.Origin = new XYZ(0, 0, level?.Elevation ?? 0);
                    plan.Range.Level = e.LevelIdValue;
                    if (plan.ViewType == ViewType.CeilingPlan) plan.ViewDirection = XYZ.BasisZ;
                    break;
                case View3D v3:
                    v3.ViewType = ViewType.ThreeD;
                    v3.ViewDirection = (Xyz(o["direction"]) ?? new XYZ(-1, 1, -1)).Normalize();
                    v3.Origin = Xyz(o["eye"]) ?? XYZ.Zero; v3.IsPerspective = o["eye"] != null;
                    v3.RightDirection = v3.ViewDirection.CrossProduct(XYZ.BasisZ).Normalize(); v3.UpDirection = v3.RightDirection.CrossProduct(v3.ViewDirection).Normalize();
                    break;
                case RevitLinkInstance link:
                    // Each link instance loads its own copy of the linked file and gets a new link
                    // type of its own, whereas in Revit all instances of one linked file share a
                    // single RevitLinkType and its linked document.
                    var file = Path.Combine(folder, (string)o["path"]);
                    link.LinkDocument = Load(doc.Application, file);
                    link.LinkDocument.IsLinked = true;
                    link.Placement = Transform.CreateTranslation(Xyz(o["origin"]) ?? XYZ.Zero);
                    link.TypeId = doc.AddElement(new RevitLinkType { Name = Path.GetFileName(file) }, BuiltInCategory.OST_RvtLinks).Id;
                    break;
            }
            if (o["geometry"] is JArray geometry)
                foreach (var solid in geometry) e.Geometry.Add(GeometryCreationUtilities.CreateExtrusionGeometry(new[] { Curves(Loop(solid["boundary"], z0)) }, XYZ.BasisZ, (double)solid["height"], new SolidOptions(Id(solid["material"]) ?? material, ElementId.InvalidElementId)));
            foreach (var face in e.Geometry.OfType<Solid>().SelectMany(s => s.Faces)) face.Reference = new Reference(e, face, null);
            // A saved value of a parameter the element already holds, such as its family's instance parameter, takes that parameter's place.
            if (o["parameters"] is JObject parameters)
                foreach (var p in parameters.Properties())
                {
                    var definition = Definition(p.Name, p.Value, definitions);
                    e.ParameterList.RemoveAll(held => held.Definition == definition);
                    e.AddParameter(definition, p.Name == "ELEM_LIGHT_PHOTOMETRIC_WEB_CACHE" && (string)p.Value == "" ? WebCache(folder, (string)parameters["FILE_PATH_PARAM"])
                        : Value(p.Value is JObject v && v["value"] != null ? v["value"] : p.Value));
                }
            if (e is View3D or ViewPlan && e.get_Parameter(BuiltInParameter.VIEW_PHASE) == null && lastPhase != null)
                e.AddParameter(Definition(nameof(BuiltInParameter.VIEW_PHASE), new JObject { ["id"] = lastPhase.Id.Value }, definitions), lastPhase.Id);
            foreach (var entity in (o["entities"] as JObject)?.Properties() ?? Enumerable.Empty<JProperty>())
            {
                var schema = ExtensibleStorage.Schema.Lookup(new Guid(entity.Name));
                if (schema == null && entity.Value["$schema"] is JObject saved)
                {
                    // The document carries its schemas, as a Revit project does.
                    var builder = new ExtensibleStorage.SchemaBuilder(new Guid(entity.Name)).SetSchemaName((string)saved["name"]);
                    foreach (var f in ((JObject)saved["fields"]).Properties())
                        if ((string)f.Value[1] == "Array") builder.AddArrayField(f.Name, Type.GetType((string)f.Value[0])); else builder.AddSimpleField(f.Name, Type.GetType((string)f.Value[0]));
                    schema = builder.Finish();
                }
                if (schema == null) continue;
                var stored = new ExtensibleStorage.Entity(schema);
                foreach (var field in ((JObject)entity.Value).Properties())
                {
                    var f = schema.GetField(field.Name);
                    if (f != null && field.Name != "$schema") stored.Values[field.Name] = field.Value.ToObject(f.ContainerType == ExtensibleStorage.ContainerType.Array ? typeof(List<>).MakeGenericType(f.ValueType) : f.ValueType);
                }
                e.Entities[schema.GUID] = stored;
            }
        }

        // An empty web cache is filled from the photometric web file beside the model, as loading the file fills it:
        // the file's bytes, two to a UTF-16 character.
        static string WebCache(string folder, string file)
        {
            var path = string.IsNullOrEmpty(file) ? null : Path.Combine(folder, file);
            if (path == null || !File.Exists(path)) return "";
            var bytes = File.ReadAllBytes(path);
            if (bytes.Length % 2 == 1) bytes = bytes.Concat(new byte[] { 32 }).ToArray();
            return System.Text.Encoding.Unicode.GetString(bytes);
        }

        static Definition Definition(string name, JToken value, Dictionary<string, Definition> definitions)
        {
            if (definitions.TryGetValue(name, out var d)) return d;
            var type = value is JObject t && t["type"] != null ? DefinitionFile.Types[(string)t["type"]]
                : Value(value is JObject j && j["value"] != null ? j["value"] : value) switch { string => SpecTypeId.String.Text, int => SpecTypeId.Int.Integer, ElementId => SpecTypeId.Reference.Material, _ => SpecTypeId.Number };
            if (value is JObject s && s["guid"] != null)
            {
                var guid = (string)s["guid"];
                if (!DefinitionFile.ByGuid.TryGetValue(guid, out var ext)) DefinitionFile.ByGuid[guid] = ext = new ExternalDefinition { GUID = new Guid(guid), Name = name, DataType = type };
                d = ext;
            }
            else d = Enum.TryParse<BuiltInParameter>(name, out var bip) ? new InternalDefinition { Name = name, BuiltInParameter = bip, DataType = type } : new InternalDefinition { Name = name, DataType = type };
            return definitions[name] = d;
        }

        static object Value(JToken v) => v.Type switch
        {
            JTokenType.String => (string)v,
            JTokenType.Boolean => (bool)v ? 1 : 0,
            JTokenType.Object when v["int"] != null => (int)v["int"],
            JTokenType.Object when v["id"] != null => new ElementId((long)v["id"]),
            JTokenType.Null => null,
            _ => (object)(double)v
        };

        // Writes back the project parameter bindings, the elements' classes, unique ids, names, categories, parameters and extensible storage, and the family, type and place of family types and instances; the rest of an element read from a model file is written as it was read.
        internal static void Save(Document doc, string path)
        {
            var bindings = new JArray();
            foreach (var (d, b) in doc.Bindings)
            {
                var binding = new JObject { ["name"] = d.Name, ["type"] = DefinitionFile.Types.FirstOrDefault(t => t.Value == d.GetDataType()).Key, ["instance"] = b is InstanceBinding, ["categories"] = new JArray(b.Categories.Select(c => c.BuiltInCategory.ToString())) };
                if (d is ExternalDefinition x) binding["guid"] = x.GUID.ToString();
                bindings.Add(binding);
            }
            var elements = new JArray();
            foreach (var e in doc.Elements)
            {
                var cls = Classes.FirstOrDefault(c => c.Value.Type == e.GetType()).Key;
                if (cls == null) continue;
                var parameters = new JObject();
                foreach (var p in e.ParameterList.Where(p => p.HasValue))
                {
                    JToken value = p.StorageType switch { StorageType.Double => p.AsDouble(), StorageType.Integer => new JObject { ["int"] = p.AsInteger() }, StorageType.ElementId => new JObject { ["id"] = p.AsElementId().Value }, _ => p.AsString() };
                    parameters[p.Definition.Name] = p.Definition is ExternalDefinition x ? new JObject { ["value"] = value, ["guid"] = x.GUID.ToString(), ["type"] = DefinitionFile.Types.FirstOrDefault(t => t.Value == x.GetDataType()).Key } : value;
                }
                var entities = new JObject();
                foreach (var entity in e.Entities.Values)
                {
                    var values = JObject.FromObject(entity.Values.ToDictionary(v => v.Key, v => v.Value));
                    values["$schema"] = new JObject { ["name"] = entity.Schema.SchemaName, ["fields"] = new JObject(entity.Schema.Fields.Select(f => new JProperty(f.FieldName, new JArray(f.ValueType.FullName, f.ContainerType.ToString())))) };
                    entities[entity.Schema.GUID.ToString()] = values;
                }
                var element = (JObject)e.Source?.DeepClone() ?? new JObject();
                element.Merge(new JObject { ["id"] = e.Id.Value, ["uniqueId"] = e.UniqueId, ["class"] = cls, ["name"] = e.Name, ["category"] = e.Category?.BuiltInCategory.ToString(), ["parameters"] = parameters, ["entities"] = entities },
                    new JsonMergeSettings { MergeArrayHandling = MergeArrayHandling.Replace });
                // A type or an instance copied or placed in the session is written with its family, type and place in this document.
                if (e is FamilySymbol fs) element["family"] = fs.Family.Id.Value;
                if (e is FamilyInstance fi && fi.Location is LocationPoint lp)
                    element.Merge(new JObject { ["symbol"] = fi.Symbol.Id.Value, ["host"] = fi.Host?.Id.Value ?? -1, ["level"] = fi.LevelIdValue.Value, ["point"] = new JArray(lp.Point.X, lp.Point.Y, lp.Point.Z), ["rotation"] = lp.Rotation * 180 / Math.PI },
                        new JsonMergeSettings { MergeArrayHandling = MergeArrayHandling.Replace });
                elements.Add(element);
            }
            File.WriteAllText(path, new JObject { ["title"] = doc.Title, ["familyDocument"] = doc.IsFamilyDocument, ["bindings"] = bindings, ["elements"] = elements }.ToString());
        }

        // Loads the families and types of a model file into the document under new ids.
        internal static Family LoadFamily(Document doc, string path)
        {
            var source = Load(doc.Application, path);
            Family first = null;
            var map = new Dictionary<Family, Family>();
            foreach (var f in source.Elements.OfType<Family>())
            {
                var copy = (Family)doc.CopyElement(f);
                copy.FamilyCategory = f.FamilyCategory == null ? null : doc.Settings.Categories.Find(f.FamilyCategory.Id.Value);
                copy.Category = null;
                map[f] = copy; first ??= copy;
            }
            foreach (var s in source.Elements.OfType<FamilySymbol>())
            {
                var copy = (FamilySymbol)doc.CopyElement(s);
                copy.Family = map[s.Family]; copy.Category = copy.Family.FamilyCategory;
            }
            return first;
        }
    }
}
