/*
 * Keeps per-category material settings for a Revit document. Rows are keyed by the string form of
 * each category's integer id, plus fixed identifier strings for the custom glass and no-material
 * rows. Load reads a stored map from the host document or builds defaults, then
 * MergeWithProjectCategories runs. That merge adds categories present in the project, moves rows
 * still keyed by name onto id keys, drops rows for categories no longer present and gives every
 * row a CategoryType. LoadFile runs the same merge after a file is deserialized, borrowing the
 * document from an existing map, while Save and SaveFile write the map back to the document or to
 * a user-chosen file.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Core.Serialization;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Category = Autodesk.Revit.DB.Category;
using Document = Autodesk.Revit.DB.Document;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
[DataContract(Namespace = "")]
public class CategoryMaterialMap : GenericMap
{
    /// <summary>
    /// Seeds a fresh map when the document holds none: ceilings get 0.8 reflectance and floors 0.2,
    /// roofs and walls keep their MaterialMapInfo defaults, and all four are marked
    /// CategoryOverride.
    /// </summary>
    private CategoryMaterialMap(Document document)
    {
        Document = document;
        
        var ceiling = new MaterialMapInfo(document.Settings.Categories[BuiltInCategory.OST_Ceilings])
        {
            Reflectance = 0.8,
            CategoryOverride = true
        };
        var floor = new MaterialMapInfo(document.Settings.Categories[BuiltInCategory.OST_Floors])
        {
            Reflectance = 0.2,
            CategoryOverride = true
        };
        var roof = new MaterialMapInfo(document.Settings.Categories[BuiltInCategory.OST_Roofs])
        {
            CategoryOverride = true
        };
        var wall = new MaterialMapInfo(document.Settings.Categories[BuiltInCategory.OST_Walls])
        {
            CategoryOverride = true
        };

        // Keys are the BuiltInCategory value as an integer string, the same form
        // AddMissingCategories builds from cat.Id.Value, so these seeded rows are matched rather
        // than duplicated during the merge.
        Map.Add(((int)BuiltInCategory.OST_Ceilings).ToString(), ceiling);
        Map.Add(((int)BuiltInCategory.OST_Floors).ToString(), floor);
        Map.Add(((int)BuiltInCategory.OST_Roofs).ToString(), roof);
        Map.Add(((int)BuiltInCategory.OST_Walls).ToString(), wall);
        
        // Adds the custom glass and no-material rows so the InteriorGlass, TransitionGlass and
        // SurfacesWithoutMaterial properties can index the map without a missing-key exception.
        ValidateCustomCategories();
    }

    /// <summary>
    /// Ensures the interior glass, transition glass and surfaces-without-material rows exist under
    /// their id keys. A glass row stored under its display name is moved to the id key with its
    /// settings intact; otherwise a new default row is created. Once the id keys are present,
    /// running it again changes nothing.
    /// </summary>
    private void ValidateCustomCategories()
    {
        // Interior Glass ID
        if (!Map.ContainsKey(InteriorGlassId))
        {
            // Convert name to ID
            if (Map.ContainsKey(InteriorGlassName))
            {
                // Moving the row to the id key preserves its settings, because
                // RemoveExtraneousCategories later keeps only id keys and would discard a row left
                // under the name.
                Map[InteriorGlassId] = Map[InteriorGlassName];
                Map.Remove(InteriorGlassName);
            }
            else
            {
                Map[InteriorGlassId] = new MaterialMapInfo(InteriorGlassName, InteriorGlassId)
                {
                    SurfaceType = SurfaceType.Transparent,
                    SurfaceDaylightType = SurfaceDaylightType.Interior,
                    CategoryOverride = true
                };
            } 
        }
        // Transition Glass
        if (!Map.ContainsKey(TransitionGlassId))
        {
            // Convert name to ID
            if (Map.ContainsKey(TransitionGlassName))
            {
                Map[TransitionGlassId] = Map[TransitionGlassName];
                Map.Remove(TransitionGlassName);
            }
            else
            {
                Map[TransitionGlassId] = new MaterialMapInfo(TransitionGlassName, TransitionGlassId)
                {
                    SurfaceType = SurfaceType.Transparent,
                    SurfaceDaylightType = SurfaceDaylightType.Transition,
                    CategoryOverride = true
                };
            } 
        }
        // Only the id key is checked for this row; when it is absent a new row is created with
        // CategoryOverride set.
        if (!Map.ContainsKey(SurfacesWithoutMaterialId))
        {
            Map[SurfacesWithoutMaterialId] = new MaterialMapInfo(SurfacesWithoutMaterialName, SurfacesWithoutMaterialId)
            {
                CategoryOverride = true
            };
        }
    }

    public override string Name => "Category Map";

    /// <summary>
    /// Order matters: rows must be added and migrated to id keys before RemoveExtraneousCategories,
    /// which keeps id keys only, and types are assigned last so every surviving row gets one.
    /// </summary>
    private void MergeWithProjectCategories()
    {
        AddMissingCategories();
        RemoveExtraneousCategories();
        InitializeCategoryTypes();
    }

    private void AddMissingCategories()
    {
        // Needed for maps read from storage, since data contract deserialization skips the
        // constructor and such maps may still hold the custom rows under their names.
        ValidateCustomCategories();
        var projectCategories = RevitExtensions.GetProjectCategories(Document, cheapMethod: false).ToList();
        foreach (var cat in projectCategories)
        {
            var id = cat.Id.Value.ToString();
            var name = cat.Name;
            MaterialMapInfo existingRowInCategoryMap = null;
            // Three cases: a row already under the id only gets its live Category attached; a row
            // under the category name is moved to the id key with MaterialId set to that id;
            // otherwise a new row is built from the category.
            if (Map.TryGetValue(id, out existingRowInCategoryMap))
            {
                existingRowInCategoryMap.Category = cat;
            }
            else if (Map.TryGetValue(name, out existingRowInCategoryMap))  // Migrate map info for categories that were stored by name
            {
                existingRowInCategoryMap.Category = cat;

                if ((id ?? "") != (existingRowInCategoryMap.MaterialId ?? ""))
                {
                    existingRowInCategoryMap.MaterialId = id;
                }

                // The loop enumerates projectCategories, not Map, so adding and removing keys here
                // is allowed; the new key is written before the old one is dropped.
                Map[id] = existingRowInCategoryMap;
                Map.Remove(name);
            }
            else
            {
                Map[id] = new MaterialMapInfo(cat);
            }
        }
    }

    /// <summary>
    /// Drops every row whose key is neither a current project category id nor one of the fixed
    /// custom ids, so categories deleted from the project and leftover name keys leave the map.
    /// </summary>
    private void RemoveExtraneousCategories()
    {
        // Create a collection of keys to be kept
        var keysToKeep = new HashSet<string>(RevitExtensions.GetProjectCategories(Document, cheapMethod: false)
            .Select(x => x.Id.Value.ToString()));
        keysToKeep.Add(InteriorGlassId);
        keysToKeep.Add(ExteriorGlassId);
        keysToKeep.Add(TransitionGlassId);
        keysToKeep.Add(SurfacesWithoutMaterialId);
        
        // Keys are copied to a list first because removing from a Dictionary while enumerating its
        // Keys throws InvalidOperationException.
        foreach (var key in Map.Keys.ToList())
        {
            if (!keysToKeep.Contains(key))
            {
                Map.Remove(key);
            }
        }
    }

    /// <summary>
    /// Sets CategoryType on every row: the fixed custom ids become Common, integer keys are
    /// resolved through the document's category table, and any key whose lookup throws becomes
    /// Other.
    /// </summary>
    private void InitializeCategoryTypes()
    {
        // Only values are changed inside this loop, never keys, so enumerating Map directly is
        // allowed.
        foreach (var categoryMap in Map)
        {
            try
            {
                var key = categoryMap.Key ?? "";
                if (key == (InteriorGlassId ?? "") ||
                    key == (ExteriorGlassId ?? "") ||
                    key == (TransitionGlassId ?? "") ||
                    key == (SurfacesWithoutMaterialId ?? ""))
                
                {
                    categoryMap.Value.CategoryType = CategoryType.Common;
                    continue;
                }
                
                // A non-numeric key throws FormatException here, which the catch below turns into
                // CategoryType.Other.
                var id = Convert.ToInt64(categoryMap.Key);
                var builtInCategory = (BuiltInCategory)id;
                var category = Document.Settings.Categories[builtInCategory];
                categoryMap.Value.CategoryType = category.ElumToolsCategoryType(true);
            }
            catch (Exception)
            {
                // not a built in category
                categoryMap.Value.CategoryType = CategoryType.Other;
            }
        }
    }

    /// <summary>
    /// Category maps never report document materials as editable, and assigning the property
    /// throws.
    /// </summary>
    public override bool DocumentMaterialsAreEditable
    {
        get => false;
        set => throw new NotSupportedException();
    }

    /// <summary>
    /// These indexers throw KeyNotFoundException if the row is absent; ValidateCustomCategories
    /// puts the rows in place during construction and during every merge.
    /// </summary>
    public MaterialMapInfo InteriorGlass => Map[InteriorGlassId];
    public MaterialMapInfo TransitionGlass => Map[TransitionGlassId];
    public MaterialMapInfo SurfacesWithoutMaterial => Map[SurfacesWithoutMaterialId];

    /// <summary>
    /// Fixed keys for the custom rows; RemoveExtraneousCategories always keeps them and
    /// InitializeCategoryTypes gives them the Common type.
    /// </summary>
    private static readonly string InteriorGlassId = "7DBB00CA-DE74-4D8D-977A-064F2019B451";
    private static readonly string ExteriorGlassId = "D63B058D-768D-40D3-9266-8E9D32B529A5";
    private static readonly string TransitionGlassId = "ECCB6EFA-DA13-489C-999C-96D6DB57BD5B";
    private static readonly string SurfacesWithoutMaterialId = "B753A005-B003-4F3F-A30C-9C1308894410";
    
    /// <summary>
    /// Display names of the custom rows, which are also the earlier keys that
    /// ValidateCustomCategories migrates to the id keys.
    /// </summary>
    private static readonly string InteriorGlassName = $"{ApplicationData.ProductNameId} Interior Glass";
    private static readonly string ExteriorGlassName = $"{ApplicationData.ProductNameId} Exterior Glass";
    private static readonly string TransitionGlassName = $"{ApplicationData.ProductNameId} Daylight Transition Glass";
    private static readonly string SurfacesWithoutMaterialName = "Surfaces Without Material";

    /// <summary>
    /// Stores the map through the host document's project information extension with repairMap
    /// false; no merge runs on save.
    /// </summary>
    public static void Save(Document hostDocument, CategoryMaterialMap map)
    {
        hostDocument.ProjectInformationElumTools().set_CategoryMaterialMap(repairMap: false, map);
    }

    /// <summary>
    /// A stored map gets the live Document reattached because Document is not serialized, while an
    /// absent map is replaced by seeded defaults; both are then merged with the project's current
    /// categories.
    /// </summary>
    public static CategoryMaterialMap Load(Document hostDocument)
    {
        var map = hostDocument.ProjectInformationElumTools().get_CategoryMaterialMap(repairMap: false);
        if (map == null)
        {
            map = new CategoryMaterialMap(hostDocument);
        }
        else
        {
            map.Document = hostDocument;
        }
        
        map.MergeWithProjectCategories();

        return map;
    }
    /// <summary>
    /// Lets the user pick a path and serializes the map there with the assembly version; cancelling
    /// writes nothing.
    /// </summary>
    public static void SaveFile(CategoryMaterialMap map)
    {
        using SaveFileDialog saveFileDialog = new SaveFileDialog();
        saveFileDialog.FileName = "CategoryMaterialMap";
        // Filter entries are description|pattern pairs joined by further pipes: the map extension
        // first, then all files.
        saveFileDialog.Filter = "Material Map Files (*.CategoryMaterialMap)|*.CategoryMaterialMap|All Files (*.*)|*.*";
        if (saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
        {
            new ValrefenDataContractSerializer<CategoryMaterialMap>().SaveFile(AssemblyData.AssemblyVersion, map, saveFileDialog.FileName);
        }
    }
    
    /// <summary>
    /// Returns the deserialized map, or null when the dialog is cancelled; the result has no
    /// Document and is not merged, which the overload below adds.
    /// </summary>
    public static CategoryMaterialMap LoadFile()
    {
        using OpenFileDialog openFileDialog = new OpenFileDialog();
        openFileDialog.Filter = "Material Map Files (*.CategoryMaterialMap)|*.CategoryMaterialMap|All Files (*.*)|*.*";
        if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
        {
            return new ValrefenDataContractSerializer<CategoryMaterialMap>().LoadFile(openFileDialog.FileName).DataObject;
        }

        return null;
    }
    /// <summary>
    /// preserveMap only lends its Document and must be non-null when a file was chosen; the file's
    /// rows replace its rows and are merged with the project's categories.
    /// </summary>
    public static CategoryMaterialMap LoadFile(CategoryMaterialMap preserveMap)
    {
        var m = LoadFile();
        if (m != null)
        {
            m.Document = preserveMap.Document;
            m.MergeWithProjectCategories();
        }
        return m;
    }

    /// <summary>
    /// Sets ResidesOnUserSelectedElement on both glass rows together; the surfaces-without-material
    /// row is left unchanged.
    /// </summary>
    public void CustomCategoriesHaveUserSelection(bool b)
    {
        Map[InteriorGlassId].ResidesOnUserSelectedElement = b;
        Map[TransitionGlassId].ResidesOnUserSelectedElement = b;
    }
}
