namespace Valrefen.Revit {
	/// <summary>
	/// None (0) is the default when no view is selected.
	/// </summary>
	public enum ElumToolsWorkingView {
		None,
		ProjectInfo,
		WorkingView,
		LuminairesView
	}
}
