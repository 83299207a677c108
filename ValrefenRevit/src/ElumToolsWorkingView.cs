/*
 * Names working views. ProjectInformation is an alias of ProjectInfo at 1, and the remaining
 * members are pinned at 100 through 106.
 */
namespace Valrefen.Revit {
	public enum ElumToolsWorkingView {
		None,
		ProjectInfo,
		WorkingView,
		LuminairesView,
		CalcPointsLayoutSheet = 100,
		LuminaireDefinition = 101,
		LuminaireManager = 102,
		LuminairePlacement = 103,
		ProjectInformation = ProjectInfo,
		RenderPreview = 104,
		RenderViewSheet = 105,
		Selection = 106,
	}
}
