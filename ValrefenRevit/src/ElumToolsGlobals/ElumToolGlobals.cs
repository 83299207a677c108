/*
 * Holds the fixed file names for stored settings (one per tool, form or calculation type) and the
 * name of the folder they belong in. Both classes are sealed with private constructors, so they
 * only hold const strings and are never instantiated.
 */
namespace Valrefen.Revit.ElumToolsGlobals
{
    /// <summary>
    /// Each value is a bare file name ending in .settings, with no folder part. As C# constants,
    /// the values are copied into any assembly that uses them when it is built.
    /// </summary>
    public sealed class FileNames
    {
        // Settings
        public const string ExceptionSettings = "ExceptionSettings.settings";
        public const string ApplicationSettings = "ApplicationSettings.settings";

        public const string CalculationViewerSettings = "CalculationViewerSettings.settings";
        public const string LayoutAssistantSettings = "LayoutAssistantSettings.settings";
        public const string RecentColors = "RecentColors.settings";
        public const string FavoriteColors = "FavoriteColors.settings";

        // Form Settings
        public const string ColorSelectorForm = "ColorSelectorForm.settings";
        public const string ColorBleedForm = "ColorBleedForm.settings";
        public const string SpecularityForm = "SpecularityForm.settings";
        /// <summary>
        /// The constant is named GlossinessForm, but its value is GlossyForm.settings. Only the
        /// string value identifies the file, so changing it points every user at a different file.
        /// </summary>
        public const string GlossinessForm = "GlossyForm.settings";
        public const string LuminanceCalculatorForm = "LuminanceCalculatorForm.settings";
        public const string LuminaireManagerForm = "LuminaireManagerForm.settings";
        public const string LightLossFactorsForm = "LightLossFactorsForm.settings";
        public const string MaterialMapForm = "MaterialMapForm.settings";
        public const string MaterialsListForm = "MaterialsListForm.settings";

        // Calculation Settings
        public const string CalcPointsForm = "CalcPointsForm.settings";
        public const string CalcPointsWorkplane = "CalcPointsWorkplane.settings";
        public const string CalcPointsGeneral = "CalcPointsGeneral.settings";
        public const string CalcPointsProjected = "CalcPointsProjected.settings";
        public const string CalcPointsTopography = "CalcPointsTopography.settings";
        public const string CalcPointsStairs = "CalcPointsStairs.settings";

        public const string HeliosViewerForm = "HeliosViewerForm.settings";
        public const string FtpManagerForm = "FtpManagerForm.settings";

        public const string LayoutAssistantSelectionForm = "LayoutAssistantSelectionForm.settings";
        public const string RenderingManagerForm = "RenderingManagerForm.settings";

        public const string WeatherSiteManagerForm = "WeatherSiteManagerForm.settings";
        public const string WeatherStationManagerForm = "WeatherStationManagerForm.settings";

        public const string DaylightingForm = "DaylightingForm.settings";

        // Schedule Creation
        public const string CreateScheduleForm = "CreateScheduleForm.settings";

        // Intefiled Calcs
        public const string CalculateViewsForm = "CalculateViewsForm.settings";

        // Daylighting View Generation
        public const string CreateDaylightingViewsForm = "CreateDaylightingViewsForm.settings";

        /// <summary>
        /// The private constructor blocks instances, so members are reached as FileNames.Name.
        /// </summary>
        private FileNames() { }
    }

    public sealed class FolderPaths
    {
        /// <summary>
        /// A relative folder name with no separators and no root.
        /// </summary>
        public const string Settings = "Settings";

        private FolderPaths() { }
    }
}
