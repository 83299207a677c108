/*
 * Builds a Helios lighting environment from Revit elements and hands it to an external viewer
 * process. InitializeEnvironment has to run first: it creates the calculation folder and loads the
 * material and category maps that every later surface mapping reads. Elements then arrive either
 * through the AddEntities and ExportElement methods or through the view exporter callbacks, which
 * share the Current* fields from InitializeExportElement to FinalizeExportElement. Surfaces are
 * given Helios materials on first use, and luminaires add photometry to the shared World.
 * FinalizeEnvironment writes everything out, and the static viewer methods register a calculation
 * task and start the viewer on the result.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using System.Diagnostics;
using System.Runtime.Versioning;
using System.Text;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.UI;
using Definition = Valrefen.Core.CalcPoints.Definition;
using Material = Autodesk.Revit.DB.Material;
using Units = Valrefen.Core.Units;
using ProgramMode = Valrefen.HeliosViewer.Globals.Mode;
using TaskDialogResult = Autodesk.Revit.UI.TaskDialogResult;

namespace Valrefen.Revit;

/// <summary>
/// Turns a Revit document, view or boundary selection into a Helios environment: the element
/// surfaces (one entity each, with the material map's reflectances), the luminaires (an entity
/// with their photometry), and the calc points, written beside the world file. It then opens the
/// calculation viewer on it, for a new, an existing or a batch calculation.
/// </summary>
[SupportedOSPlatform("windows")]
public class HeliosExport
{
    const string ViewerFileName = "Valrefen.HeliosViewer.exe";

    /// <summary>
    /// Private, so instances come only through Create.
    /// </summary>
    HeliosExport(HeliosExportSettings settings)
    {
        ExportSettings = settings;
    }

    public static HeliosExport Create(HeliosExportSettings settings) => new HeliosExport(settings);

    public HeliosExportSettings ExportSettings { get; set; }

    public HeliosWorld World { get; } = new HeliosWorld();

    /// <summary>
    /// A fresh GUID for each export; it ties together the settings file, the task file, the
    /// calculation info cache entry and the origin info stored on elements.
    /// </summary>
    public string CalculationId { get; set; } = Guid.NewGuid().ToString();

    /// <summary>
    /// The world file (.wld) of the environment, set by InitializeEnvironment.
    /// </summary>
    public string EnvironmentFilePath { get; private set; }

    /// <summary>
    /// Tested with HasFlag below: Horticulture, Emergency and Daylighting each switch a part of the
    /// settings or viewer setup.
    /// </summary>
    public CalculationMode CalculationMode => ExportSettings.CalcModeOrDefault;

    /// <summary>
    /// Evaluated on every access and falls back to default parameters when the project info view,
    /// its settings or their daylighting is null.
    /// </summary>
    public DaylightParameters Daylighting => ExportSettings.ProjectInfoView?.ProjectSettings()?.Daylighting ?? new DaylightParameters();

    /// <summary>
    /// When true, HandleInvalidLuminaires returns true without showing its dialog.
    /// </summary>
    public bool SuppressNoValidLuminairesMessage { get; set; }

    /// <summary>
    /// The material map rows of the surfaces exported, by Helios material name.
    /// </summary>
    public Dictionary<string, MaterialMapInfo> ExportMaterials { get; } = new Dictionary<string, MaterialMapInfo>();

    Document HostDocument => ExportSettings.HostDocument;

    /// <summary>
    /// Null until InitializeEnvironment; keyed by document, and FindMaterialRow picks an entry by
    /// matching the document Title.
    /// </summary>
    Dictionary<Document, MaterialMap> MaterialMaps;
    /// <summary>
    /// Null until InitializeEnvironment; it supplies category override rows and the
    /// SurfacesWithoutMaterial fallback row.
    /// </summary>
    CategoryMaterialMap CategoryMap;
    readonly List<LuminaireFamilyInstance> Luminaires = new List<LuminaireFamilyInstance>();
    /// <summary>
    /// Keys of elements already handled by the ElementInfo overload of AddEntities, so an element
    /// reached through several boundaries is exported once.
    /// </summary>
    readonly HashSet<string> ExportedElementIds = new HashSet<string>();
    /// <summary>
    /// Deduplicated by definition Id in ExportCalcPoints; written as the calc points definitions
    /// file.
    /// </summary>
    readonly List<Definition> CalcPointsDefinitions = new List<Definition>();
    readonly List<Series> CalcPointsSeries = new List<Series>();
    /// <summary>
    /// Kept in insertion order without duplicates by AddDependencyOriginatingElement; each is
    /// stamped with the calculation id when the viewer opens.
    /// </summary>
    readonly List<string> OriginatingElementIds = new List<string>();
    readonly HashSet<string> CalcPointsInstanceIds = new HashSet<string>();
    readonly HashSet<ElumToolsElementId> IncludedElementIds = new HashSet<ElumToolsElementId>();

    /// <summary>
    /// State of the single element being exported from a view: set by InitializeExportElement,
    /// filled by the parse and write callbacks, consumed and cleared by FinalizeExportElement.
    /// </summary>
    Element CurrentElement;
    List<Surface3> CurrentSurfaces;
    LuminaireFamilyInstance CurrentLuminaire;

    #region Environment

    /// <summary>
    /// Names the environment, picks its folder and loads the material maps; must run before
    /// anything is added.
    /// </summary>
    public bool InitializeEnvironment()
    {
        try
        {
            // This also creates the folder on disk, and every side file is later written beside
            // this path.
            EnvironmentFilePath = CreateUniqueCalculationEnvironmentFilePath(HostDocument, ExportSettings.EnvironmentName);
            World.Name = ExportSettings.HeliosSafeEnviornmentName();
            // A null list of linked documents is treated as no links.
            MaterialMaps = MaterialMap.GetMaterialMaps(HostDocument, (ExportSettings.LinkedDocumentInfo ?? Enumerable.Empty<LinkedDocumentInfo>()).ToList());
            CategoryMap = CategoryMaterialMap.Load(HostDocument);
            return true;
        }
        catch (Exception ex)
        {
            ex.Log("HeliosExport.InitializeEnvironment: could not initialize the environment");
            return false;
        }
    }

    /// <summary>
    /// Writes the world, its materials and photometry, the calc points and the calculation
    /// settings; false when nothing could be written.
    /// </summary>
    public bool FinalizeEnvironment()
    {
        try
        {
            // Nothing is written when there are neither entities nor calc points; calc points
            // alone still produce a world with no entities.
            if (World.Entities.Count == 0 && CalcPointsDefinitions.Count == 0) return false;
            var folder = Path.GetDirectoryName(EnvironmentFilePath);
            // Calc points definitions and series are written as JSON, while the calculation
            // settings below use the default XML mode.
            SaveFile(new Valrefen.Core.CalcPoints.DefinitionGroup(CalcPointsDefinitions), Path.Combine(folder, HeliosStandalone.CalcPointsDefinitionsFileName), Mode.JsonDotNetJson);
            SaveFile(new SeriesGroup(CalcPointsSeries), Path.Combine(folder, HeliosStandalone.CalcPointsSeriesFileName), Mode.JsonDotNetJson);
            // CalcPointsLayerId is the mode's name; Horticulture marks a horticulture environment
            // and Emergency a direct-light-only one.
            var settings = new HeliosCalculationSettings
            {
                Radiosity = ExportSettings.GetRadiosityParameters(),
                Raytrace = ExportSettings.ElumToolsCalculationSettings.Raytrace,
                Daylighting = Daylighting,
                CalculationId = CalculationId,
                CalcPointsLayerId = CalculationMode.ToString(),
                HorticultureEnviornment = CalculationMode.HasFlag(CalculationMode.Horticulture),
                DirectOnlyEnviornment = CalculationMode.HasFlag(CalculationMode.Emergency),
            };
            SaveFile(settings, Path.Combine(folder, HeliosStandalone.CalculationSettingsFileName));
            // The side files above are already on disk whatever this returns.
            return World.WriteWorldFiles(EnvironmentFilePath);
        }
        catch (Exception ex)
        {
            ex.Log("HeliosExport.FinalizeEnvironment: could not write the environment");
            return false;
        }
    }

    /// <summary>
    /// Each file is stamped with the assembly version by the serializer.
    /// </summary>
    static bool SaveFile<T>(T data, string filepath, Mode mode = Mode.DataContractSerializerXml) =>
        new ValrefenDataContractSerializer<T> { SerializationMode = mode }.SaveFile(AssemblyData.AssemblyVersion, data, filepath);

    /// <summary>
    /// A new, empty folder for a calculation of the document, and the world file path in it.
    /// </summary>
    public static string CreateUniqueCalculationEnvironmentFilePath(Document doc, string calculationName)
    {
        // A null or empty name becomes "Calculation"; otherwise the name is reduced to ASCII and
        // characters that are invalid in a file name become "_".
        var name = string.IsNullOrEmpty(calculationName) ? "Calculation" : PathUtilities.ReplaceInvalidFileNameCharacters(calculationName.ToAscii(), "_");
        // A new GUID in "N" form (32 hex digits, no dashes) for each call, so two exports with the
        // same name never share a folder.
        var folder = Path.Combine(ApplicationData.FileSystem.UserLocalTemporaryFolder.FullName, "Calculations", Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(folder);
        return Path.Combine(folder, name + ".wld");
    }

    public void AddDependencyOriginatingElement(Element element)
    {
        // Null is ignored, and a UniqueId already listed is not added again.
        if (element != null && !OriginatingElementIds.Contains(element.UniqueId)) OriginatingElementIds.Add(element.UniqueId);
    }

    #endregion

    #region Entities

    /// <summary>
    /// Exports the boundaries: their own surfaces, the elements and luminaires inside them and
    /// their calc points. Returns the entity of the boundary surfaces, or null when there is none.
    /// </summary>
    public HeliosEntity AddEntities(IEnumerable<BoundaryElement> boundaries)
    {
        // A null sequence, null boundaries and boundaries without an extrusion definition are
        // dropped; with none left, nothing is touched and null is returned.
        var list = boundaries.EmptyIfNullValrefen().Where(b => b?.ExtrusionDefinition != null).ToList();
        if (list.Count == 0) return null;
        foreach (var boundary in list) AddDependencyOriginatingElement(boundary.Element.Element);
        // The calc points of every boundary are exported before any geometry.
        foreach (var instance in list.SelectMany(b => b.CalcPointsDefinitions)) ExportCalcPoints(instance);

        // Boundary surfaces all take the row for surfaces without material, whatever material they
        // carry.
        var surfaces = list.SelectMany(b => b.SolidGeometry.Surfaces).Select(s => s.WithMaterialId(AddMaterial(CategoryMap.SurfacesWithoutMaterial))).ToList();
        // All boundaries share one entity; it is null when they have no surfaces.
        var boundaryEntity = AddEntity("Boundaries", surfaces, false);

        var booleanMode = ExportSettings.ElumToolsCalculationSettings.SpatialElements.BooleanMode;
        // The calculation solid is built from the extrusions, widened by the boundary, lower and
        // upper buffers from the spatial element settings.
        var creator = new ExtrusionCalculationSolidCreator(HostDocument, list.Select(b => b.ExtrusionDefinition), booleanMode.BoundaryBuffer, booleanMode.LowerBuffer, booleanMode.UpperBuffer, null);
        if (creator.CalculationSolid != null)
        {
            // The boundary elements themselves are excluded from the search, so they are not
            // exported again as ordinary elements.
            var excluded = list.Select(b => b.Element.Element.Id).ToList();
            AddEntities(creator.GetElementsIntersectingSolid(ExportSettings.LinkedDocumentInfo, ExportSettings.CalculationPhase, excluded, null, null));
        }
        return boundaryEntity;
    }

    /// <summary>
    /// Exports each element: luminaires with their photometry, calc points instances as calc
    /// points, anything else as surfaces.
    /// </summary>
    public void AddEntities(IEnumerable<ElementInfo> elements)
    {
        foreach (var info in elements.EmptyIfNullValrefen())
        {
            var element = info.Element;
            // HashSet.Add returns false for a key already present, which skips elements met
            // before.
            if (element == null || !ExportedElementIds.Add(info.UniqueLinkId)) continue;
            var instance = CalcPointsDefinitionInstance.Create(element);
            // A calc points instance contributes only its calc points; it does not become an
            // entity and is not recorded as an included element.
            if (instance != null)
            {
                ExportCalcPoints(instance);
                continue;
            }
            IncludedElementIds.Add(new ElumToolsElementId(element, info.Link));
            ExportElement(element, info.LinkTransform);
        }
    }

    /// <summary>
    /// Exports one element with the transform: a luminaire as a luminaire entity, else its
    /// surfaces; null when it has none.
    /// </summary>
    public HeliosEntity ExportElement(Element element, Transform transform)
    {
        // The luminaire test comes first, so a luminaire always yields a luminaire entity, even
        // when it has no surfaces.
        if (LuminaireFamilyInstance.IsLuminaireFamilyInstance(element))
        {
            return AddLuminaire(new LuminaireFamilyInstance(element), transform);
        }
        var geometry = GeometryParser.CreateSurfacesFromElement(element, transform);
        // The element's UniqueId names the entity; an element without surfaces gives null and adds
        // nothing.
        return AddEntity(element.UniqueId, MapSurfaces(element, geometry.Surfaces), false);
    }

    /// <summary>
    /// Adds the luminaire's geometry entity, then one photometry entry and one source color factor
    /// for each light source, in source order.
    /// </summary>
    HeliosEntity AddLuminaire(LuminaireFamilyInstance luminaire, Transform transform)
    {
        Luminaires.Add(luminaire);
        // From FinalizeExportElement the transform is null.
        var geometry = GeometryParser.CreateSurfacesFromElement(luminaire.Instance, transform);
        var entity = AddEntity(luminaire.CalculationName, MapSurfaces(luminaire.Instance, geometry.Surfaces), true);
        // This mode-dependent factor scales each source color below.
        var factor = luminaire.get_TotalLightOutputFactor(CalculationMode);
        foreach (var source in luminaire.LuminaireDefinition.Sources)
        {
            var photometry = source.Definition.FactoredPhotometry;
            // The key uses the count before insertion, so indices run 0, 1, 2 in insertion order;
            // a third entry for symbol "Downlight" gets key "Downlight_2", index 2 and file
            // "Downlight_2.ies".
            var key = $"{luminaire.SymbolName}_{World.Photometry.Count}";
            World.Photometry[key] = new HeliosPhotometry { Index = World.Photometry.Count, FileName = PathUtilities.ReplaceInvalidFileNameCharacters(key.ToAscii(), "_") + ".ies", FileData = photometry.BuildIesFile() };
            var color = source.Definition.CalculateSourceColor(true, true);
            // Alpha is always 1; only R, G and B carry the output factor.
            entity.SourceColorFactors.Add(new Color4(color.R * factor, color.G * factor, color.B * factor, 1));
        }
        return entity;
    }

    HeliosEntity AddEntity(string groupId, IReadOnlyCollection<Surface3> surfaces, bool isLuminaire)
    {
        // A non-luminaire with no surfaces gives null, while a luminaire entity is added even when
        // empty.
        if (surfaces.Count == 0 && !isLuminaire) return null;
        var entity = new HeliosEntity
        {
            GroupId = groupId,
            IsLuminaire = isLuminaire,
            FileData = EntityFileData(groupId, surfaces),
        };
        World.Entities.Add(entity);
        return entity;
    }

    /// <summary>
    /// The entity file: its vertices, then each polygon as its material index and vertex
    /// indices, in the world file's notation.
    /// </summary>
    string EntityFileData(string name, IEnumerable<Surface3> surfaces)
    {
        // Each polygon, the boundary and each opening alike, gets its own run of vertices, and no
        // vertex is shared. A first surface with a 4-node boundary, one 4-node opening and
        // material index 2 yields vertices 0 to 7, the lines "2 4 0 1 2 3" and "2 4 4 5 6 7", and
        // POLYGONS 2.
        var vertices = new List<Vector3>();
        var polygons = new StringBuilder();
        int count = 0;
        foreach (var surface in surfaces)
        {
            // A null boundary or a null opening is skipped.
            foreach (var polygon in new[] { surface.Boundary }.Concat(surface.Openings).Where(p => p != null))
            {
                var first = vertices.Count;
                vertices.AddRange(polygon.Nodes);
                // The surface's MaterialId must already be a World.Materials key made by
                // AddMaterial, as MapSurfaces and the boundary mapping ensure.
                polygons.Append(World.Materials[surface.MaterialId].Index).Append(' ').Append(polygon.Nodes.Length);
                for (int i = 0; i < polygon.Nodes.Length; i++) polygons.Append(' ').Append(first + i);
                polygons.AppendLine();
                count++;
            }
        }
        var builder = new StringBuilder();
        builder.AppendLine($"ENTITY {name}");
        builder.AppendLine($"VERTICES {vertices.Count}");
        // Invariant formatting keeps the decimal point independent of the user's culture.
        foreach (var v in vertices) builder.AppendLine($"< {v.X.ToInvariantString(World.PrecisionFormat)} {v.Y.ToInvariantString(World.PrecisionFormat)} {v.Z.ToInvariantString(World.PrecisionFormat)} >");
        builder.AppendLine($"POLYGONS {count}");
        builder.Append(polygons);
        builder.AppendLine("END_FILE");
        return builder.ToString();
    }

    /// <summary>
    /// Gives each surface the Helios material of its map row (the category override where one is
    /// on, else the material's own row, else the row for surfaces without material).
    /// </summary>
    List<Surface3> MapSurfaces(Element element, IEnumerable<Surface3> surfaces)
    {
        MaterialMapInfo categoryRow = null;
        // The category is looked up by its numeric id as a string; an override row, when on,
        // applies to every surface of the element.
        if (element.Category != null && CategoryMap.Map.TryGetValue(element.Category.Id.Value.ToString(), out var row) && row.CategoryOverride) categoryRow = row;
        // Without an override, each surface resolves its own material row.
        return surfaces.Select(s => s.WithMaterialId(AddMaterial(categoryRow ?? FindMaterialRow(s.MaterialId)))).ToList();
    }

    MaterialMapInfo FindMaterialRow(string materialId)
    {
        // An id without the material group delimiter means no material row, so the fallback row is
        // used.
        if (string.IsNullOrEmpty(materialId) || !materialId.Contains(GeometryParser.MaterialGroupDelimiter)) return CategoryMap.SurfacesWithoutMaterial;
        var group = GeometryParser.GetMaterialGroupId(materialId);
        // With no map whose document Title equals the group, the default pair has a null Key and
        // the lookup falls through to the fallback row.
        var map = MaterialMaps.FirstOrDefault(m => m.Key.Title == group);
        // The material is resolved in that document and matched to a map row by its name.
        if (map.Key?.GetElement(GeometryParser.GetMaterialId(materialId)) is Material material && map.Value.Map.TryGetValue(material.Name, out var info)) return info;
        return CategoryMap.SurfacesWithoutMaterial;
    }

    /// <summary>
    /// The Helios material of the row, added on first use; its name is the row's id.
    /// </summary>
    string AddMaterial(MaterialMapInfo info)
    {
        // Rows with the same document name and material id share one Helios material. Index is the
        // count before insertion, so materials are numbered 0, 1, 2 in order of first use.
        var name = $"{info.DocumentName}|{info.MaterialId}";
        if (!World.Materials.ContainsKey(name))
        {
            var r = info.ReflectanceColor;
            World.Materials[name] = new HeliosMaterial
            {
                Index = World.Materials.Count,
                Name = info.MaterialName,
                Reflectance = info.SurfaceType == SurfaceType.Transparent ? new Color4(0, 0, 0) : new Color4(r.R, r.G, r.B),
                Transmittance = info.IsTransmissive() ? new Color4(r.R * info.Transmittance, r.G * info.Transmittance, r.B * info.Transmittance) : new Color4(0, 0, 0),
            };
            // Stored under the same key as the Helios material.
            ExportMaterials[name] = info;
        }
        return name;
    }

    #endregion

    #region Export from a view (custom exporter)

    /// <summary>
    /// Starts an element of the view; a calc points instance is taken whole (parsed).
    /// </summary>
    public void InitializeExportElement(Element element, Transform transform, ref bool parsed)
    {
        // Resets the per-element state; anything collected for an element that was never finalized
        // is discarded here.
        CurrentElement = element;
        CurrentSurfaces = new List<Surface3>();
        CurrentLuminaire = null;
        var instance = CalcPointsDefinitionInstance.Create(element);
        if (instance != null)
        {
            ExportCalcPoints(instance);
            // Only ever set to true; the caller's value is otherwise left as it was.
            parsed = true;
        }
    }

    /// <summary>
    /// Rooms, spaces and areas have no faces in a view: their surfaces are parsed here.
    /// </summary>
    public void InitializeParseElement(Element element, ref Transform transform, ref bool parsed)
    {
        if (element is SpatialElement)
        {
            // The geometry goes into CurrentSurfaces like the faces of any other element.
            ParseInitializedExportElement(element, transform);
            parsed = true;
        }
    }

    public void ParseInitializedExportElement(Element element, Transform transform)
    {
        var geometry = GeometryParser.CreateSurfacesFromElement(element, transform);
        // The null-conditional makes this a no-op when no element has been started.
        CurrentSurfaces?.AddRange(geometry.Surfaces);
    }

    public void FinalizeParseElement(Element element, ref Transform transform, ref bool parsed) { }

    public void SetCurrentLuminaireInstanceWithSources(LuminaireFamilyInstance luminaire) => CurrentLuminaire = luminaire;

    public void WriteSurfaceGroup(IEnumerable<Surface3> surfaces) => CurrentSurfaces?.AddRange(surfaces);

    /// <summary>
    /// The daylight type is not used; the surfaces are collected as usual.
    /// </summary>
    public void WriteSurfaceGroup(IEnumerable<Surface3> surfaces, SurfaceDaylightType daylightType) => WriteSurfaceGroup(surfaces);

    public void ParseMesh(PolymeshTopology node, SurfaceDaylightType daylightFunction, string materialGroup, ElementId materialId, Transform3 transform)
    {
        // The mesh surfaces are built first and then moved by the given transform.
        var mesh = GeometryParser.CreateSurfacesFromPolyMesh(node, materialGroup, materialId, true);
        CurrentSurfaces?.AddRange(mesh.Transform(transform).Surfaces);
    }

    /// <summary>
    /// Ends the element: its collected surfaces become an entity, or a luminaire entity where it
    /// carries light sources.
    /// </summary>
    public void FinalizeExportElement(Element element, bool writeSurfaces)
    {
        // Nothing happens when no element was started, for example on a second call for the same
        // element.
        if (CurrentElement == null) return;
        // Recorded without a link, from the parameter rather than CurrentElement.
        IncludedElementIds.Add(new ElumToolsElementId(element));
        if (CurrentLuminaire != null)
        {
            // A luminaire takes precedence: the collected surfaces are dropped and its geometry is
            // rebuilt from the instance with a null transform.
            AddLuminaire(CurrentLuminaire, null);
        }
        else if (writeSurfaces && CurrentSurfaces.Count > 0)
        {
            // With writeSurfaces false, the collected surfaces are discarded.
            AddEntity(element.UniqueId, MapSurfaces(element, CurrentSurfaces), false);
        }
        // Clearing the state turns later collecting callbacks into no-ops until the next
        // InitializeExportElement.
        CurrentElement = null;
        CurrentSurfaces = null;
        CurrentLuminaire = null;
    }

    public void ExportCalcPoints(CalcPointsDefinitionInstance instance)
    {
        var definition = instance.CalcPointsDefinition;
        // The first instance of a definition wins; later instances of the same definition add
        // neither their instance id nor their series.
        if (definition == null || CalcPointsDefinitions.Any(d => d.Id == definition.Id)) return;
        CalcPointsDefinitions.Add(definition);
        CalcPointsInstanceIds.Add(instance.Instance.UniqueId);
        // The stored series keep the metrics they were made with; a metric added since is calculated too.
        CalcPointsSeries.AddRange((instance.CalcPointsSeries?.Series ?? Enumerable.Empty<Series>()).Select(s => s.WithMetrics(instance.CalcPointsSimpleDefinition.Metrics)));
    }

    #endregion

    #region Luminaire checks

    /// <summary>
    /// Asks whether to go on when luminaires with light sources are hidden in the exported views;
    /// true to go on.
    /// </summary>
    public bool HandleInvisibleLuminaires(IReadOnlyList<LuminaireFamilyInstance> allLuminaires, IEnumerable<LuminaireFamilyInstance> exported, string calculationName)
    {
        // Visibility is judged by UniqueId. With 10 luminaires in all and 8 exported, the dialog
        // reports 2, and only Ok lets the calculation go on.
        var exportedIds = new HashSet<string>(exported.EmptyIfNullValrefen().Select(l => l.Instance.UniqueId));
        var invisible = allLuminaires.EmptyIfNullValrefen().Where(l => !exportedIds.Contains(l.Instance.UniqueId)).ToList();
        if (invisible.Count == 0) return true;
        var dialog = new Autodesk.Revit.UI.TaskDialog(calculationName)
        {
            MainInstruction = $"{invisible.Count} " + ControlExtensions.LocalizeOrDefault("luminaires are not visible and are left out of the calculation."),
            CommonButtons = TaskDialogCommonButtons.Ok | TaskDialogCommonButtons.Cancel,
        };
        return dialog.Show() == TaskDialogResult.Ok;
    }

    /// <summary>
    /// Tells when no exported luminaire has valid photometry (unless suppressed); true to go on.
    /// </summary>
    public bool HandleInvalidLuminaires(IReadOnlyList<LuminaireFamilyInstance> allLuminaires, IEnumerable<LuminaireFamilyInstance> exported, string calculationName)
    {
        var list = exported.EmptyIfNullValrefen().ToList();
        // One luminaire with a valid photometric source is enough; an empty exported list shows
        // the dialog unless it is suppressed.
        if (list.Any(l => l.ContainsAtLeastOneValidPhotometricLightSource) || SuppressNoValidLuminairesMessage) return true;
        var dialog = new Autodesk.Revit.UI.TaskDialog(calculationName)
        {
            MainInstruction = ControlExtensions.LocalizeOrDefault("No luminaire with valid photometry is in the calculation."),
            CommonButtons = TaskDialogCommonButtons.Ok | TaskDialogCommonButtons.Cancel,
        };
        return dialog.Show() == TaskDialogResult.Ok;
    }

    #endregion

    #region Calculation viewer

    /// <summary>
    /// Registers the calculation task and opens the viewer on the new environment (as the layout
    /// assistant with layoutAssistant).
    /// </summary>
    public static bool OpenCalculationViewerNewCalculation(HeliosExport export, bool layoutAssistant = false)
    {
        // False when there is no export or InitializeEnvironment never set its path.
        if (export?.EnvironmentFilePath == null) return false;
        var doc = export.HostDocument;
        // Each originating element still present in the host document is stamped in its own
        // transaction; elements from linked documents are skipped.
        foreach (var id in export.OriginatingElementIds)
        {
            var element = doc.GetElement(id);
            if (element != null && !element.Document.IsLinked)
                doc.InvokeTransaction(() => { element.CalculationOriginatingElementInfo = new CalculationOriginatingElementInfo(id, export.CalculationId); }, "Store calculation origin");
        }
        // The task is registered before the viewer starts.
        AddTask(doc, export, layoutAssistant ? CalculationTaskMode.LayoutAssistant : CalculationTaskMode.Radiosity);
        return OpenViewer(doc, export.EnvironmentFilePath, export.CalculationMode, layoutAssistant ? ProgramMode.LayoutAssistant : ProgramMode.CalculationViewer, null);
    }

    public static bool OpenCalculationViewerExistingCalculation(Document doc, string environmentFilePath, CalculationMode mode) =>
        OpenViewer(doc, environmentFilePath, mode, ProgramMode.CalculationViewer, null);

    /// <summary>
    /// Opens the viewer's calculation explorer on all the environments, listed in a json file.
    /// </summary>
    public static bool OpenCalculationViewerBatchCalculator(IEnumerable<HeliosExport> exports)
    {
        var list = exports.EmptyIfNullValrefen().Where(e => e?.EnvironmentFilePath != null).ToList();
        if (list.Count == 0) return false;
        var doc = list[0].HostDocument;
        foreach (var export in list) AddTask(doc, export, CalculationTaskMode.Radiosity);
        // Repeated environment names get a numbered suffix: three exports named "Level 1" become
        // "Level 1", "Level 1 (2)" and "Level 1 (3)".
        var batch = list.GroupBy(e => e.ExportSettings.EnvironmentName).SelectMany(g => g.Select((e, i) => (name: i == 0 ? g.Key : $"{g.Key} ({i + 1})", e.EnvironmentFilePath)))
            .ToDictionary(x => x.name, x => x.EnvironmentFilePath);
        // A new GUID makes each batch file name unique in the temporary folder.
        var batchFile = Path.Combine(ApplicationData.FileSystem.UserLocalTemporaryFolder.FullName, $"Batch{Guid.NewGuid():N}.json");
        File.WriteAllText(batchFile, Newtonsoft.Json.JsonConvert.SerializeObject(batch));
        // The viewer opens on the first environment in its mode and receives the batch file to
        // list the others.
        return OpenViewer(doc, list[0].EnvironmentFilePath, list[0].CalculationMode, ProgramMode.CalculationExplorer, batchFile);
    }

    static void AddTask(Document doc, HeliosExport export, CalculationTaskMode taskMode)
    {
        var (calculationId, mode, environmentFilePath) = (export.CalculationId, export.CalculationMode, export.EnvironmentFilePath);
        // The task is written beside the world file under the same name with a .task extension.
        var task = new CalculationTask(calculationId, mode.ToString(), doc.ElumToolsInfo().ElumToolsDocumentNameId, environmentFilePath, ApplicationData.FileSystem.UserLocalTemporaryCalculationTasksFolder.FullName) { Mode = taskMode };
        // The completed task brings its results back into the document under this calculation.
        ElumToolsCalculationManager.CalculationInfoCache[calculationId] = new CalculationInfo
        {
            Id = calculationId,
            Mode = mode,
            Name = export.ExportSettings.EnvironmentName,
            DependencyInfo =
            {
                OriginatingElementIds = new HashSet<string>(export.OriginatingElementIds),
                CalcPointsInstanceIds = export.CalcPointsInstanceIds,
                IncludedElementIds = export.IncludedElementIds,
            },
        };
        new ValrefenDataContractSerializer<CalculationTask>().SaveFile(AssemblyData.AssemblyVersion, task, Path.ChangeExtension(environmentFilePath, ".task"));
        // The null-conditional skips registration when there is no task manager; the .task file is
        // still written.
        ElumToolsCalculationManager.TaskManager?.AddTask(task);
    }

    /// <summary>
    /// Starts the viewer program beside this assembly with the environment and its settings.
    /// </summary>
    static bool OpenViewer(Document doc, string environmentFilePath, CalculationMode mode, ProgramMode programMode, string batchFile)
    {
        try
        {
            var length = ProjectUnits.Length(doc);
            // Feet or inches give watts per square foot; any other length unit gives watts per
            // square meter.
            var powerDensity = length is Units.Feet or Units.Inches ? Units.WattsPerSquareFoot : Units.WattsPerSquareMeter;
            // Annual daylight is enabled only when the mode has Daylighting and the project's
            // daylighting settings enable it.
            var settingsPath = programMode == ProgramMode.LayoutAssistant
                ? CalculationViewerSettingsManager.UpdateLayoutAssistantSettings(mode, length, ProjectUnits.Illuminance(doc), powerDensity)
                : CalculationViewerSettingsManager.UpdateCalculationViewerSettings(mode, length, ProjectUnits.Illuminance(doc), powerDensity, mode.HasFlag(CalculationMode.Daylighting) && doc.ProjectInformationElumTools()?.ProjectSettings()?.Daylighting?.AnnualDaylightEnabled == true);
            // The environment path comes first, followed by key=value pairs; the list is later
            // joined with spaces, so paths are wrapped in quotes.
            var arguments = new List<string>
            {
                Quote(environmentFilePath),
                $"ProgramMode={programMode}",
                $"ParentProductName={Quote(ApplicationData.ProductNameId)}",
                $"ParentProductVersion={AssemblyData.FileVersion}",
                $"HeliosViewerSettingsPath={Quote(settingsPath)}",
            };
            if (batchFile != null) arguments.Add($"EnvironmentFilePathsJsonFile={Quote(batchFile)}");
            var viewer = Path.Combine(Path.GetDirectoryName(AssemblyData.Location), ViewerFileName);
            // Success means only that a process was started; the viewer runs on its own and is not
            // awaited.
            return Process.Start(new ProcessStartInfo(viewer, string.Join(" ", arguments)) { UseShellExecute = false }) != null;
        }
        catch (Exception ex)
        {
            // Any failure, from the unit lookup to process start, is logged and reported as false.
            ex.Log($"HeliosExport.OpenViewer: could not open the calculation viewer on {environmentFilePath}");
            return false;
        }
    }

    static string Quote(string text) => $"\"{text}\"";

    #endregion
}
