/*
 * View modes with implicit values ProjectMaterial = 0, CategoryOverride = 1 and SelectMaterials =
 * 2.
 */
namespace Valrefen.Revit {
	public enum MaterialMapViewMode {
		ProjectMaterial,
		CategoryOverride,
		SelectMaterials
	}
}
