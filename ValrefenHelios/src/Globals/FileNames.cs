/*
 * Holds settings file names, one per HeliosSettingsType member, chosen by
 * Globals.GetSettingsFileName; the private constructor prevents instantiation.
 */
namespace Valrefen.Helios.Globals
{
    public sealed class FileNames
    {
        public const string DaylightingForm = "DaylightingForm.settings";

        public const string WeatherSiteManagerForm = "WeatherSiteManagerForm.settings";

        public const string WeatherStationManagerForm = "WeatherStationManagerForm.settings";

        private FileNames() { }
    }
}
