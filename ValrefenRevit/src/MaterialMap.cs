/*
 * Maintains a name-keyed map of material settings for a Revit document or one of its links and
 * keeps it in step with the document's materials. Load reads a stored map or starts empty,
 * attaches the document and merges. Map entries whose material is missing are dropped or created
 * in the project, entries whose material exists are reconciled one way or the other, and project
 * materials not yet mapped are added. For non-editable documents bidirectional entries become
 * unidirectional, while Save pushes bidirectional entries back into document materials. Loading
 * from a file adds a user-driven merge and marks materials used by elements as in use.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Core.Serialization;
using Valrefen.UI;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Document = Autodesk.Revit.DB.Document;
using TaskDialogResult = Autodesk.Revit.UI.TaskDialogResult;
using TaskDialog = Autodesk.Revit.UI.TaskDialog;
using Material = Autodesk.Revit.DB.Material;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
[DataContract(Namespace = "")]
public class MaterialMap : GenericMap
{
    /// <summary>
    /// Falls back to "Unknown" when the document is missing or its title cannot be read; SaveFile
    /// uses this as the default file name.
    /// </summary>
    public override string Name
    {
        get
        {
            if (Document == null)
            {
                "MaterialMap.Name: Document is null, returning 'Unknown'".Log();
                return "Unknown";
            }

            try
            {
                return Document.Title ?? "Unknown";
            }
            catch (Exception ex)
            {
                ex.Log("MaterialMap.Name: Exception getting document title");
                return "Unknown";
            }
        }
    }

    /// <summary>
    /// Private, so instances come only from Load and from the storage or file deserializers.
    /// </summary>
    private MaterialMap(){}

    /// <summary>
    /// Copies each bidirectional entry's settings onto every document material of the same name,
    /// comparing null names as empty. Linked documents are skipped entirely, and a failure on one
    /// entry is logged without stopping the rest.
    /// </summary>
    private void UpdateMaterialsDatabase()
    {
        if (Document == null)
        {
            "MaterialMap.UpdateMaterialsDatabase: Document is null, skipping update".Log();
            return;
        }
        
        try
        {
            if (!Document.IsLinked)
            {
                var materials = Document.GetMaterialElements();
                if (materials == null)
                {
                    $"MaterialMap.UpdateMaterialsDatabase: GetMaterialElements returned null for document {Document.Title}, skipping update"
                        .Log();
                    return;
                }
                
                if (Map == null || Map.Values == null)
                {
                    "MaterialMap.UpdateMaterialsDatabase: Map or Map.Values is null, skipping update".Log();
                    return;
                }
                
                foreach (var map in Map.Values)
                {
                    if (map == null) continue;
                    
                    try
                    {
                        if (map.LinkBehavior == MaterialLinkBehavior.Bidirectional)
                        {
                            var name = map.MaterialName;
                            foreach (var material in materials.Where(x => x != null && (x.Name ?? "") == (name ?? "")))
                            {
                                // Destination comes first: this writes the map entry into the
                                // Revit material, the reverse of UpdateProperties(map, material).
                                MaterialMapInfo.UpdateProperties(material, map);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"MaterialMap.UpdateMaterialsDatabase: Exception updating material {map?.MaterialName}");
                    }
                }
            }
        }
        catch (Exception ex)
        {
            ex.Log($"MaterialMap.UpdateMaterialsDatabase: Exception updating materials database for document {Document?.Title}");
        }
    }

    /// <summary>
    /// Runs the two handlers in a fixed order. HandleNonExistentMaterials may create materials and
    /// append them to the shared list, so HandleExistentMaterials then finds them present instead
    /// of adding them again. resolveAutomatically suppresses every dialog, and projectEditable
    /// false also prevents any material creation.
    /// </summary>
    public void MergeMapMaterialsWithProjectMaterials(bool resolveAutomatically, bool projectEditable)
    {
        if (Document == null)
        {
            "MaterialMap.MergeMapMaterialsWithProjectMaterials: Document is null, skipping merge".Log();
            return;
        }
        
        try
        {
            // Before we save this we want to cleanup the existing material map of materials that don't exist in the model or
            // update materials that do exist.
            var documentMaterials = Document.GetMaterialElements();
            if (documentMaterials == null)
            {
                $"MaterialMap.MergeMapMaterialsWithProjectMaterials: GetMaterialElements returned null for document {Document.Title}, skipping merge"
                    .Log();
                return;
            }
            
            // Things in the map that aren't in the project
            HandleNonExistentMaterials(resolveAutomatically, documentMaterials, projectEditable);
            // Things in the project, whether or not they are in the map.
            HandleExistentMaterials(resolveAutomatically, documentMaterials);
            
            // Entries on a non-editable document lose Bidirectional so that
            // UpdateMaterialsDatabase does not try to write them back on save.
            if (!projectEditable && Map != null && Map.Values != null)
            {
                foreach (var map in Map.Values)
                {
                    if (map != null && map.LinkBehavior == MaterialLinkBehavior.Bidirectional)
                    {
                        map.LinkBehavior = MaterialLinkBehavior.Unidirectional;
                    }
                }
            }
        }
        catch (Exception ex)
        {
            ex.Log($"MaterialMap.MergeMapMaterialsWithProjectMaterials: Exception merging materials for document {Document?.Title}");
        }
    }

    /// <summary>
    /// Resolves map entries that have no same-named material in the document: each is either
    /// removed from the map or created in the project and filled from the entry. With
    /// resolveAutomatically or a non-editable project, every such entry is removed without asking.
    /// </summary>
    private void HandleNonExistentMaterials(bool resolveAutomatically, List<Material> documentMaterials, bool projectEditable)
    {
        // Names are gathered first because the second loop removes from Map, which is not allowed
        // while enumerating it.
        var materialsNotInDoc = new List<string>();
        foreach (var map in Map.Values)
        {
            var name = map.MaterialName;
            if (!documentMaterials.Any(x => (x.Name ?? "") == (name ?? "")))
            {
                materialsNotInDoc.Add(map.MaterialName);
            }
        }

        TaskDialogResult dialogResult = TaskDialogResult.None;
        bool applyToAll = false;
        
        // dialogResult carries over between iterations, so once Apply to all is ticked later
        // entries reuse the last choice without a dialog. Example: with three missing materials,
        // choosing Ignore with the box ticked on the first prompt removes all three after one
        // dialog.
        foreach (var s in materialsNotInDoc)
        {
            using var dialog = new TaskDialog(ControlExtensions.LocalizeOrDefault("Materials map"));
            dialog.MainInstruction =
                "'" + s + ControlExtensions.LocalizeOrDefault("' does not exist.  ");
            dialog.MainContent = ControlExtensions.LocalizeOrDefault(
                "The material exists in the materials map, but does not exist in the project.");
            dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1,
                ControlExtensions.LocalizeOrDefault("Ignore (recommended)."));
            dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2,
                ControlExtensions.LocalizeOrDefault("Add the material to the project."));
            dialog.VerificationText =
                ControlExtensions.LocalizeOrDefault("Apply to all.");
            if (resolveAutomatically || !projectEditable)
            {
                // This is bidirectional or the update isn't going to stick anyway because the document is linked
                dialogResult = TaskDialogResult.CommandLink1;
            }
            else
            {
                if (!applyToAll)
                {
                    dialogResult = dialog.Show();
                    applyToAll = dialog.WasVerificationChecked();
                }
            }

            // A dialog closed without a command link gives a result matching neither case, so that
            // entry stays in the map unchanged.
            switch (dialogResult)
            {
                // Don't integrate
                case TaskDialogResult.CommandLink1:
                    Map.Remove(s);
                    break;
                // Add to project
                case TaskDialogResult.CommandLink2:
                    var map = Map[s];
                    // Material.Create changes the document, which the Revit API allows only inside
                    // an open transaction. The new material is appended to documentMaterials so
                    // HandleExistentMaterials treats it as existing.
                    var material = (Material)Document.GetElement(Material.Create(Document, s));
                    documentMaterials.Add(material);
                    
                    MaterialMapInfo.UpdateProperties(material, map);
                    break;
            }
        }
    }
    
    /// <summary>
    /// Reconciles each document material with the map. A mapped material gets its live Material
    /// attached and, if the properties differ, is synced from the project automatically or after a
    /// dialog. An unmapped material is added as a new entry built from the material.
    /// </summary>
    private void HandleExistentMaterials(bool resolveAutomatically, List<Material> documentMaterials)
    {
        var dialogResult = TaskDialogResult.None;
        var applyToAll = false;
        // On a linked project, conflicts take the project values silently, so only editable
        // documents with resolveAutomatically false show the dialog.
        var editable = !Document.IsLinked;
        foreach (var material in documentMaterials)
        {
            if (Map.ContainsKey(material.Name))
            {
                var map = Map[material.Name];
                map.Material = material;

                // Identical properties need no decision, so no dialog is shown for them.
                if ((MaterialMapInfo.SameRevitProperties(map, material)))
                {
                    continue;
                }

                if (resolveAutomatically || !editable)
                {
                    MaterialMapInfo.UpdateProperties(map, material);
                    continue;
                }

                using var mergeDialog = new TaskDialog(ControlExtensions.LocalizeOrDefault("Materials map"));
                mergeDialog.MainInstruction =
                    "'" + map.MaterialName + ControlExtensions.LocalizeOrDefault("' already exists.  ");
                mergeDialog.MainContent =
                    ControlExtensions.LocalizeOrDefault(
                    "The material exists in the project and also exists in the materials map.");
                mergeDialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1,
                    ControlExtensions.LocalizeOrDefault(
                    "Use the project material properties (recommended)."));
                mergeDialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2,
                    ControlExtensions.LocalizeOrDefault(
                    "Use the map material properties."));
                mergeDialog.VerificationText =
                    ControlExtensions.LocalizeOrDefault(
                    "Apply to all conflicts.");
                
                // Same carry-over as in HandleNonExistentMaterials: after Apply to all conflicts
                // is ticked, the last choice applies to every later conflict.
                if (!applyToAll)
                {
                    dialogResult = mergeDialog.Show();
                    applyToAll = mergeDialog.WasVerificationChecked();
                }

                // Every case continues, so only materials absent from the map reach the Add below;
                // a result matching no case leaves the entry's values as they were.
                switch (dialogResult)
                {
                    default:
                        continue;
                    case TaskDialogResult.CommandLink1:
                        MaterialMapInfo.UpdateProperties(map, material);
                        continue;
                    case TaskDialogResult.CommandLink2:
                        MaterialMapInfo.UpdateProperties(material, map);
                        continue;
                    case TaskDialogResult.CommandLink3:
                        var mat = (Material)Document.GetElement(Material.Create(Document, Name));
                        documentMaterials.Add(mat);
                        MaterialMapInfo.UpdateProperties(mat, map);
                        continue;
                }
            }
            // Map.Add throws on an existing key, but this key was just found absent.
            Map.Add(material.Name, new MaterialMapInfo(material));
        }
    }

    /// <summary>
    /// Walks every category, its parent and its subcategories, marking each material used by an
    /// element in those categories as InUse and adding a row for materials not yet mapped. A parent
    /// reached from several children is scanned each time, and repeated marking has the same effect
    /// as marking once.
    /// </summary>
    public void MergeMapWithUsedMaterials()
    {
        using (var catIterator = Document.Settings.Categories.ForwardIterator())
        {
            while (catIterator.MoveNext())
            {
                // Each Category wraps native Revit data and is disposed as soon as it has been
                // processed.
                using var category = (Category)catIterator.Current;
                MergeMapWithCategoryMaterials(category);
                if (category.Parent != null)
                {
                    MergeMapWithCategoryMaterials(category.Parent);
                }
                using (var catIterator2 = category.SubCategories.ForwardIterator())
                {
                    while (catIterator2.MoveNext())
                    {
                        using var categoryChild = (Category)catIterator2.Current;
                    
                        MergeMapWithCategoryMaterials(categoryChild);
                    }
                }
            }
        }
    }
    private void MergeMapWithCategoryMaterials(Category category)
    {
        // Only categories reporting material quantities are scanned, which limits the element
        // collection to those categories.
        if (category.HasMaterialQuantities)
        {
            using var c = new FilteredElementCollector(Document).OfCategoryId(category.Id);
            foreach (var e in c)
            {
                MergeMapWithElementMaterials(e);
            }
        }
    }
    private void MergeMapWithElementMaterials(Element element)
    {
        if (element != null)
        {
            // Ids that do not resolve to a Material element are ignored.
            foreach (var materialId in element.GetMaterialIdsAll())
            {
                if (Document.GetElement(materialId) is Material material)
                {
                    if (Map.ContainsKey(material.Name))
                    {
                        Map[material.Name].InUse = true;
                    }
                    else
                    {
                        Map.Add(material.Name, new MaterialMapInfo(material));
                        Map[material.Name].InUse = true;
                    }
                }
            }
        }
    }

    /// <summary>
    /// Writes the map to the host document, then pushes bidirectional entries into the document's
    /// materials.
    /// </summary>
    public static void Save(Document hostDocument, MaterialMap map)
    {
        hostDocument.ProjectInformationElumTools().set_MaterialMap(repairMap: false, map);
        map.UpdateMaterialsDatabase(); 
    }

    /// <summary>
    /// Stores the map on the link element; the push that follows does nothing here because
    /// UpdateMaterialsDatabase skips linked documents.
    /// </summary>
    public static void Save(LinkedDocumentInfo link, MaterialMap map)
    {
        link.LinkElement.set_MaterialMap(repairMap: false, map);
        map.UpdateMaterialsDatabase();
    }

    /// <summary>
    /// Returns null only for a null document. The merge runs with automatic resolution on an
    /// editable project, so project values win every conflict, unmapped project materials are added
    /// and entries for missing materials are dropped. Any exception yields an empty map bound to
    /// the document.
    /// </summary>
    public static MaterialMap Load(Document hostDocument)
    {
        if (hostDocument == null)
        {
            "MaterialMap.Load: hostDocument is null, returning null".Log();
            return null;
        }

        try
        {
            var element = hostDocument.ProjectInformationElumTools();
            if (element == null)
            {
                $"MaterialMap.Load: ProjectInformationElumTools is null for document {hostDocument.Title}, creating new map".Log();
                // Don't return here - we can still load/merge materials even without the element
            }
            
            // A missing project information element is treated like a missing stored map.
            var map = element?.get_MaterialMap(repairMap: false);
            if (map == null)
            {
                map = new MaterialMap();
            }
            
            map.Document = hostDocument;
            map.MergeMapMaterialsWithProjectMaterials(true, true);
            
            return map;
        }
        catch (Exception ex)
        {
            ex.Log($"MaterialMap.Load: Exception loading material map from document {hostDocument?.Title}");
            "MaterialMap.Load: Returning new MaterialMap due to exception".Log();
            return new MaterialMap { Document = hostDocument };
        }
    }

    /// <summary>
    /// Same flow for a linked document but with projectEditable false, so no materials are created
    /// and bidirectional entries become unidirectional. Returns null when the link or its document
    /// is missing.
    /// </summary>
    public static MaterialMap Load(LinkedDocumentInfo link)
    {
        if (link == null)
        {
            "MaterialMap.Load: link is null, returning null".Log();
            return null;
        }

        if (link.LinkDocument == null)
        {
            "MaterialMap.Load: LinkDocument is null for link, returning null".Log();
            return null;
        }

        try
        {
            if (link.LinkElement == null)
            {
                $"MaterialMap.Load: LinkElement is null for link document {link.LinkDocument.Title}, creating new map".Log();
                // Don't return here - we can still load/merge materials even without the element
            }
                
            var map = link.LinkElement?.get_MaterialMap(repairMap: false);
            if (map == null)
            {
                map = new MaterialMap();
            }
            
            map.Document = link.LinkDocument;
            map.MergeMapMaterialsWithProjectMaterials(true, false);

            return map;
        }
        catch (Exception ex)
        {
            ex.Log($"MaterialMap.Load: Exception loading material map from linked document {link?.LinkDocument?.Title}");
            "MaterialMap.Load: Returning new MaterialMap due to exception".Log();
            return new MaterialMap { Document = link.LinkDocument };
        }
    }

    public static Dictionary<Document, MaterialMap> GetMaterialMaps(Document doc)
    {
        // Collects maps for the host and for every link returned by GetLoadedLinkedDocuments.
        return GetMaterialMaps(doc, doc.GetLoadedLinkedDocuments());
    }

    /// <summary>
    /// Keyed by each map's Document. The host map is loaded through doc.InvokeTransaction and links
    /// are loaded directly; a failure for one document is logged and that document is left out.
    /// Links use the indexer, so a link whose Document equals an existing key replaces that entry
    /// instead of throwing.
    /// </summary>
    public static Dictionary<Document, MaterialMap> GetMaterialMaps(Document doc, List<LinkedDocumentInfo> links)
    {
        var multiMaterialMap = new Dictionary<Document, MaterialMap>();
        try
        {
            multiMaterialMap.Add(doc, doc.InvokeTransaction(() => Load(doc),
                ControlExtensions.LocalizeOrDefault("Load Material Map."),
                ControlExtensions.LocalizeOrDefault("Failed to load Material Map.")));
        }
        catch (Exception ex)
        {
            ex.Log(ControlExtensions.LocalizeOrDefault("Error extracting material map from project:") + "  " + doc.Title);
        }
        
        foreach (var link in links)
        {
            try
            {
                var map = Load(link);
                if (map != null)
                {
                    multiMaterialMap[map.Document] = map;
                }
            }
            catch (Exception ex)
            {
                ex.Log(ControlExtensions.LocalizeOrDefault("Error extracting material map from project:") + "  " + link.LinkDocument.Title);
            }
        }

        return multiMaterialMap;
    }

    public static void SaveFile(MaterialMap map)
    {
        using SaveFileDialog saveFileDialog = new SaveFileDialog();
        // The default name is the document title, or "Unknown" when it cannot be read.
        saveFileDialog.FileName = map.Name;
        saveFileDialog.Filter = ControlExtensions.LocalizeOrDefault("Material Map Files") + " (*.MaterialMap)|*.MaterialMap|" + ControlExtensions.LocalizeOrDefault("All Files") + " (*.*)|*.*";
        if (saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
        {
            new ValrefenDataContractSerializer<MaterialMap>().SaveFile(AssemblyData.AssemblyVersion, map, saveFileDialog.FileName);
        }
    }
    
    /// <summary>
    /// Returns the deserialized map, or null on cancel; the result has no Document until
    /// LoadFileInternal sets it.
    /// </summary>
    private static MaterialMap LoadFile()
    {
        using OpenFileDialog openFileDialog = new OpenFileDialog();
        openFileDialog.Filter = ControlExtensions.LocalizeOrDefault("Material Map Files") + " (*.MaterialMap)|*.MaterialMap|" + ControlExtensions.LocalizeOrDefault("All Files") + " (*.*)|*.*";
        if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
        {
            return new ValrefenDataContractSerializer<MaterialMap>().LoadFile(openFileDialog.FileName).DataObject;
        }

        return null;
    }
    
    /// <summary>
    /// Runs the file load and merge through hostDocument.InvokeTransaction, since the merge may
    /// create materials in the project.
    /// </summary>
    public static MaterialMap LoadFile(Document hostDocument, MaterialMap preserveMap)
    {
        return hostDocument.InvokeTransaction(() => LoadFileInternal(preserveMap),
            ControlExtensions.LocalizeOrDefault("Load Material Map file."),
            ControlExtensions.LocalizeOrDefault("Failed to load Material Map file."));
    }

    /// <summary>
    /// The loaded map takes preserveMap's Document and merges with dialogs enabled, allowing
    /// material creation only when that document is not linked. It then marks materials used by
    /// elements as in use. Returns null on cancel and leaves preserveMap untouched.
    /// </summary>
    private static MaterialMap LoadFileInternal(MaterialMap preserveMap)
    {
        var m = LoadFile();
        if (m != null)
        {
            m.Document = preserveMap.Document;
            m.MergeMapMaterialsWithProjectMaterials(false, !preserveMap.Document.IsLinked);
            m.MergeMapWithUsedMaterials();
        }
        return m;
    }
}
