namespace Valrefen.Revit {
	/// <summary>
	/// Implicit numbering from 0; inserting a member shifts the value of every later kind.
	/// </summary>
	public enum ElumToolsSettingsType {
		ExceptionSettings,
		ApplicationSettings,
		CalculationViewerSettings,
		LayoutAssistantSettings,
		RecentColors,
		FavoriteColors,
		ColorSelectorForm,
		ColorBleedForm,
		SpecularityForm,
		GlossinessForm,
		LuminanceCalculatorForm,
		LuminaireManagerForm,
		LightLossFactorsForm,
		MaterialMapForm,
		MaterialsListForm,
		CalcPointsForm,
		CalcPointsWorkplane,
		CalcPointsGeneral,
		CalcPointsProjected,
		CalcPointsTopography,
		CalcPointsStairs,
		HeliosViewerForm,
		FtpManagerForm,
		WeatherSiteManagerForm,
		WeatherStationManagerForm,
		DaylightingForm,
		LayoutAssistantSelectionForm,
		RenderingManagerForm,
		CreateScheduleForm,
		CalculateViewsForm,
		CreateDaylightingViewsForm
	};
}
