/*
 * Names the forms whose settings Globals maps to FileNames entries.
 */
namespace Valrefen.Helios
{
    public enum HeliosSettingsType
    {
        DaylightingForm,
        WeatherSiteManagerForm,
        WeatherStationManagerForm
    }
}
