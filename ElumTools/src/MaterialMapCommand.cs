/*
 * Lets the user edit the material maps for the project and each linked document, plus the category
 * material map, and then saves them. InitializeMaps loads the maps and marks the selected entries
 * before the dialog opens. After OK, Execute compares the dialog's maps with freshly loaded stored
 * copies and saves them. It then passes the ids of changed materials and categories to
 * CalculationManager so their dependencies are invalidated. The three fields carry state from
 * InitializeMaps to Execute and between the two Initialize helpers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;
using Valrefen.Core;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class MaterialMapCommand : ElumToolsProjectAnyViewCommand
	{
		/// <summary>
		/// Holds the project map at index 0, then one map per link that loaded; Execute relies on
		/// this order when it splits the dialog's maps.
		/// </summary>
		private IEnumerable<MaterialMap> OriginalMaterialMaps;
		private CategoryMaterialMap CategoryMap;
		/// <summary>
		/// Set by InitializeMaterialMaps when any selected material entry is transmissive, then
		/// handed to the category map.
		/// </summary>
		private bool CustomCategoriesHaveSelection;

		public override Result Execute()
		{
			if (Doc == null)
			{
				RevitMessages.NullReferenceDetected("Document");
				return Result.Failed;
			}

			InitializeMaps();

			using (var form = new MaterialMapForm(OriginalMaterialMaps.ToList(), CategoryMap, ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.UserInterface), ApplicationData.Settings.UILanguage))
			{
				if (form.ShowDialog() == DialogResult.OK)
				{
					MaterialMap projectMaterialMap = form.MaterialMaps[0];
					List<MaterialMap> linkMaterialMaps = form.MaterialMaps.Skip(1).ToList();
					List<MaterialMapInfo> changedMaterialMapInfo = new List<MaterialMapInfo>();
					List<MaterialMapInfo> changedCategoryMapInfo = new List<MaterialMapInfo>();

					// The stored map is reloaded here to compare against the edits; a material
					// missing from it counts as changed.
					MaterialMap projectMaterialMapFromRevit = RevitTransactionWrapper.InvokeTransaction(Doc, () => MaterialMap.Load(Doc), "Load Material Map.", "Failed to load Material Map.");


					foreach (MaterialMapInfo newMaterialMapInfo in projectMaterialMap.Map.Values)
					{
						if (!projectMaterialMapFromRevit.Map.TryGetValue(newMaterialMapInfo.MaterialName, out MaterialMapInfo oldMaterialMapInfo) || MaterialMapInfo.MaterialsAreUnequal(newMaterialMapInfo, oldMaterialMapInfo))
							changedMaterialMapInfo.Add(newMaterialMapInfo);
					}

					MaterialMap.Save(Doc, projectMaterialMap);

					foreach (LinkedDocumentInfo linkDocumentInfo in Links)
					{
						string linkTile = linkDocumentInfo.LinkDocument.Title;
						// Link maps are matched to link documents by title, with a null name or
						// title treated as empty; a link with no matching map is left untouched.
						MaterialMap linkMaterialMap = linkMaterialMaps.FirstOrDefault(x => (x.Name ?? "") == (linkTile ?? ""));

						if (linkMaterialMap != null)
						{
							MaterialMap linkMaterialMapFromRevit = MaterialMap.Load(linkDocumentInfo);

							foreach (MaterialMapInfo newMaterialMapInfo in linkMaterialMap.Map.Values)
							{
								if (!linkMaterialMapFromRevit.Map.TryGetValue(newMaterialMapInfo.MaterialName, out MaterialMapInfo oldMaterialMapInfo) || MaterialMapInfo.MaterialsAreUnequal(newMaterialMapInfo, oldMaterialMapInfo))
									changedMaterialMapInfo.Add(newMaterialMapInfo);
							}

							MaterialMap.Save(linkDocumentInfo, linkMaterialMap);
						}
					}

					// The stored category map must be read before CategoryMaterialMap.Save below,
					// or it would already hold the new values.
					CategoryMaterialMap projectCategoryMapFromRevit = CategoryMaterialMap.Load(Doc);
					CategoryMaterialMap newCategoryMaterialMap = form.CategoryMap;

					foreach (MaterialMapInfo newCategoryMapInfo in newCategoryMaterialMap.Map.Values)
					{
						MaterialMapInfo oldCategoryMapInfo = projectCategoryMapFromRevit.Map[newCategoryMapInfo.MaterialId];

						// A category counts as changed when its override flag flipped, or when the
						// override stays on and the material differs; with the override off on
						// both sides, a material difference is ignored.
						if (newCategoryMapInfo.CategoryOverride != oldCategoryMapInfo.CategoryOverride || (newCategoryMapInfo.CategoryOverride && MaterialMapInfo.MaterialsAreUnequal(newCategoryMapInfo, oldCategoryMapInfo)))
							changedCategoryMapInfo.Add(newCategoryMapInfo);
					}

					CategoryMaterialMap.Save(Doc, newCategoryMaterialMap);

					// Entries with no material or category yield no element id, so they invalidate
					// nothing.
					var materialsToResync = changedMaterialMapInfo.Where(x => x.Material != null).Select(x => new ElumToolsElementId(x.Material)).ToList();
					var categoryOverridesToResync = changedCategoryMapInfo.Where(x => x.Category != null).Select(x => new ElumToolsElementId(x.Category)).ToList();

					var calculationManager = new CalculationManager(Doc);
					calculationManager.InvalidateDependencies(materialsToResync);
					calculationManager.InvalidateDependencies(categoryOverridesToResync);

					return Result.Succeeded;
				}

				return Result.Cancelled;
			}
		}

		/// <summary>
		/// Loads the project map inside a transaction, then each link map, skipping any link whose
		/// map is null; each kept map is first merged with the materials in use.
		/// </summary>
		private void InitializeMaps()
		{
			MaterialMap projectMaterialMap = RevitTransactionWrapper.InvokeTransaction(Doc, () => MaterialMap.Load(Doc), "Load Material Map.", "Failed to load Material Map.");
			projectMaterialMap.MergeMapWithUsedMaterials();
			List<MaterialMap> linkMaterialMaps = new List<MaterialMap>();

			foreach (LinkedDocumentInfo link in Links)
			{
				MaterialMap linkMaterialMap = MaterialMap.Load(link);

				if (linkMaterialMap != null)
				{
					linkMaterialMap.MergeMapWithUsedMaterials();
					linkMaterialMaps.Add(linkMaterialMap);
				}
			}

			linkMaterialMaps.Insert(0, projectMaterialMap);
			OriginalMaterialMaps = linkMaterialMaps;

			MaterialGetter materialGetter = new MaterialGetter(Doc, Phase, Links, linkMaterialMaps);
			// Material maps are initialized first because InitializeCategoryMaps reads the
			// CustomCategoriesHaveSelection flag they set.
			InitializeMaterialMaps(materialGetter);
			InitializeCategoryMaps(materialGetter);
		}

		private void InitializeMaterialMaps(MaterialGetter materialGetter)
		{
			CustomCategoriesHaveSelection = false;

			HashSet<string> selectedMaterialIds = materialGetter.GetElementMaterialUniqueIds(SelectedElements).ToHashSet();

			foreach (var materialMap in OriginalMaterialMaps)
			{
				var map = materialMap.Map;
				// For example, if a selected element uses a transmissive material, every entry for
				// that material in any map is marked and the flag is set.
				var infosContainingSelectedMaterials = map.Values.Where(x => x.Material != null && selectedMaterialIds.Contains(x.Material.UniqueId));

				foreach (var info in infosContainingSelectedMaterials)
				{
					info.ResidesOnUserSelectedElement = true;

					if (!CustomCategoriesHaveSelection && info.IsTransmissive())
						CustomCategoriesHaveSelection = true;
				}
			}
		}

		private void InitializeCategoryMaps(MaterialGetter materialGetter)
		{
			CategoryMap = CategoryMaterialMap.Load(Doc);
			HashSet<string> userSelectedCategoryNames = materialGetter.GetUserSelectedCategories().Select(x => x.Name).ToHashSet();

			// Entries are matched to selected categories by name; an entry with no category gives
			// a null key, which matches only a null selected name.
			foreach (var categoryInfo in CategoryMap.Map.Select(x => x.Value))
				if (userSelectedCategoryNames.Contains(categoryInfo.Category?.Name.EmptyIfNull()))
					categoryInfo.ResidesOnUserSelectedElement = true;

			CategoryMap.CustomCategoriesHaveUserSelection(CustomCategoriesHaveSelection);
		}
	}
}
