/*
 * Builds settings providers for the application's forms. GetSettingsProvider wraps the info from
 * GetSettingsProviderInfo, which combines the company and product identifiers, the assembly file
 * version, the settings folder and a file name that GetSettingsFileName picks from the settings
 * type, so each form's settings land in their own file.
 */
using Valrefen.Core;

namespace Valrefen.Helios.Globals
{
    public static class Globals
    {
        public const string CompanyName = "Contoso Photometrics, Inc.";
        /// <summary>
        /// Used to establish the name of the application's data folder.
        /// </summary>
        public const string CompanyNameId = "Contoso Photometrics";
        /// <summary>
        /// Used to establish the name of the application's data folder.
        /// </summary>
        public const string ProductNameId = "Helios";

        /// <summary>
        /// https://www.dotnetcharting.com/webhelp-win44/web/license.htm
        /// </summary>
        internal const string DotNetChartingLicenseKey = "YOUR_DOTNETCHARTING_LICENSE_KEY";

        public static ValrefenSettingsProvider<T> GetSettingsProvider<T>(HeliosSettingsType settings) where T : new()
        {
            return new ValrefenSettingsProvider<T>(GetSettingsProviderInfo(settings));
        }

        public static ValrefenSettingsProviderInfo GetSettingsProviderInfo(HeliosSettingsType settings)
        {
            return new ValrefenSettingsProviderInfo(CompanyNameId, ProductNameId, AssemblyData.FileVersion, FolderPaths.Settings,
                GetSettingsFileName(settings), true);
        }

        /// <summary>
        /// Maps each of the three HeliosSettingsType members to its FileNames constant; any other
        /// value falls through to null, which GetSettingsProviderInfo then passes on as the file
        /// name.
        /// </summary>
        private static string GetSettingsFileName(HeliosSettingsType settings)
        {
            switch (settings)
            {
                case HeliosSettingsType.DaylightingForm:
                    return FileNames.DaylightingForm;
                case HeliosSettingsType.WeatherSiteManagerForm:
                    return FileNames.WeatherSiteManagerForm;
                case HeliosSettingsType.WeatherStationManagerForm:
                    return FileNames.WeatherStationManagerForm;
                default:
                    break;
            }

            return null;
        }
    }
}
