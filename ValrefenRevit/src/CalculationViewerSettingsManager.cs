/*
 * Prepares the settings that a calculation viewer or a layout assistant dialog reads. Each public
 * method loads the stored HeliosViewerSettings for its own settings type, overwrites selected
 * fields, saves the result and returns where it was saved. The overwritten values come from the
 * caller's mode, units and daylight choice, plus fixed application paths, help topics and a
 * license. The two methods share the icon lookup in GetIconImage but use different settings types.
 * Nothing is kept between calls, and every call does a fresh load and save.
 */
using Valrefen.Core;
using Valrefen.Helios;
using Valrefen.Licensing;
using Valrefen.Revit.My.Resources;
using System.Drawing;
using System.Runtime.Versioning;
using Units = Valrefen.Core.Units;

namespace Valrefen.Revit;

/// <summary>
/// Has no fields; both public methods are static and work only through the settings provider each
/// one fetches.
/// </summary>
[SupportedOSPlatform("windows")]
public class CalculationViewerSettingsManager
{
    /// <summary>
    /// Loads the calculation viewer settings, applies the given units and mode, saves them and
    /// returns the settings file path.
    /// </summary>
    public static string UpdateCalculationViewerSettings(CalculationMode mode,
                                                         Units length,
                                                         Units illuminance,
                                                         Units powerDensity,
                                                         bool annualDaylight)
    {
        // Each call overwrites the license, icon, help topics, database paths, units and daylight
        // flags; any other setting keeps its stored value.
        var settingsProvider = ApplicationData.GetSettingsProvider<HeliosViewerSettings>(ElumToolsSettingsType.CalculationViewerSettings);
        var calculationSettings = settingsProvider.Load();
        // The license is rebuilt on every call from the current file version, so any stored
        // license is replaced rather than reused.
        calculationSettings.License = new License(LicensedProduct.ElamentsSoftware2D,
                                                  AssemblyData.FileVersion,
                                                  RenewalMode.AnyFuture,
                                                  string.Empty);

        // A mode not mapped in GetIconImage stores a null icon, which clears any icon saved
        // earlier.
        calculationSettings.Icon = GetIconImage(mode);

        // The parent form and the calculation viewer share the rendering topic here, while the
        // layout assistant method gives its parent form its own topic.
        calculationSettings.ParentFormHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Rendering_the_Calculated_Results);

        calculationSettings.CalculationViewerHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Rendering_the_Calculated_Results);

        // The settings and summary dialogs both point at the same calculation options topic.
        calculationSettings.CalculationSettingsHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Calculation_Viewer___Calculation_Options);

        calculationSettings.CalculationSummaryHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Calculation_Viewer___Calculation_Options);

        calculationSettings.DaylightParametersHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Daylighting_Parameters);

        calculationSettings.WeatherSiteHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Daylighting_Site_Locations);

        calculationSettings.WeatherStationHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Daylighting_Weather_Stations);
            
        // Only this method sets the raytrace and contour topics; the layout assistant method
        // leaves whatever its stored settings already hold for them.
        calculationSettings.RaytraceViewerHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Raytrace_Viewer);

        calculationSettings.RaytraceSettingsHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Raytrace_Settings);

        calculationSettings.ContourSettingsHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Contour_Settings);

        // Both database paths are read from the current file system locations on each call, so a
        // stored path is refreshed whenever those locations change.
        calculationSettings.SiteDatabaseFilePath =
            ApplicationData.FileSystem.DaylightingSiteDatabaseFileInfo.FullName;

        calculationSettings.WeatherDatabaseFilePath =
            ApplicationData.FileSystem.DaylightingWeatherDatabaseFileInfo.FullName;

        // Units are stored exactly as given, with no check that each one suits its quantity.
        calculationSettings.LengthDisplayUnits = length;
        calculationSettings.IlluminanceDisplayUnits = illuminance;
        calculationSettings.PowerDensityDisplayUnits = powerDensity;

        // Annual daylight and daylight with electric light are mutually exclusive; the plain
        // daylight option is always off.
        calculationSettings.EnableDaylightAllowed = false;
        // For example, annualDaylight = true gives EnableDaylightElectricLightAllowed = false and
        // EnableAnnualDaylightAllowed = true, and false gives the reverse.
        calculationSettings.EnableDaylightElectricLightAllowed = !annualDaylight;
        calculationSettings.EnableAnnualDaylightAllowed = annualDaylight;

        // Saving is the last step, so the file at the returned path holds every value assigned
        // above.
        settingsProvider.Save(calculationSettings);
        // The returned path lets the caller pass these saved settings on to the viewer.
        return settingsProvider.Info.SettingsPath;
    }

    /// <summary>
    /// Same as the viewer settings, but saved as layout assistant settings, with the parent help
    /// topic and daylight flags set for that dialog.
    /// </summary>
    public static string UpdateLayoutAssistantSettings(CalculationMode mode,
                                                       Units length,
                                                       Units illuminance,
                                                       Units powerDensity)
    {
        // Uses the layout assistant settings type, so this load and save stay apart from the
        // viewer's settings.
        var settingsProvider = ApplicationData.GetSettingsProvider<HeliosViewerSettings>(ElumToolsSettingsType.LayoutAssistantSettings);
        var calculationSettings = settingsProvider.Load();
        calculationSettings.License = new License(LicensedProduct.ElamentsSoftware2D,
                                                  AssemblyData.FileVersion,
                                                  RenewalMode.AnyFuture,
                                                  string.Empty);

        calculationSettings.Icon = GetIconImage(mode);

        // Only the parent form topic differs from the viewer method; the other help topics set
        // here match it.
        calculationSettings.ParentFormHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Layout_Assistant_dialog);

        calculationSettings.CalculationViewerHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Rendering_the_Calculated_Results);

        calculationSettings.CalculationSettingsHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Calculation_Viewer___Calculation_Options);

        calculationSettings.CalculationSummaryHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Calculation_Viewer___Calculation_Options);

        calculationSettings.DaylightParametersHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Daylighting_Parameters);

        calculationSettings.WeatherSiteHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Daylighting_Site_Locations);

        calculationSettings.WeatherStationHelpTopicProvider =
            ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Daylighting_Weather_Stations);

        calculationSettings.SiteDatabaseFilePath =
            ApplicationData.FileSystem.DaylightingSiteDatabaseFileInfo.FullName;

        calculationSettings.WeatherDatabaseFilePath =
            ApplicationData.FileSystem.DaylightingWeatherDatabaseFileInfo.FullName;

        calculationSettings.LengthDisplayUnits = length;
        calculationSettings.IlluminanceDisplayUnits = illuminance;
        calculationSettings.PowerDensityDisplayUnits = powerDensity;

        // Here daylight with electric light is always allowed and annual daylight never is.
        calculationSettings.EnableDaylightAllowed = false;
        calculationSettings.EnableDaylightElectricLightAllowed = true;
        calculationSettings.EnableAnnualDaylightAllowed = false;

        settingsProvider.Save(calculationSettings);
        // As in the viewer method, the returned path names the settings just saved.
        return settingsProvider.Info.SettingsPath;
    }

    /// <summary>
    /// Returns null for a mode without a mapped icon.
    /// </summary>
    private static Bitmap? GetIconImage(CalculationMode mode)
    {
        // Each of the four listed modes maps to its large command image, and the discard arm
        // covers every other enum value.
        return mode switch
        {
            CalculationMode.Default => Images.GeneralUseModeCommand_Large,
            CalculationMode.Daylighting => Images.DaylightingEnabled_Large,
            CalculationMode.Emergency => Images.EmergencyModeCommand_Large,
            CalculationMode.Horticulture => Images.HorticultureModeCommand_Large,
            _ => null,
        };
    }
}
