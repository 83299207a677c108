/*
 * Holds the settings folder name passed to ValrefenSettingsProviderInfo; it cannot be
 * instantiated.
 */
namespace Valrefen.Helios.Globals
{
    public sealed class FolderPaths
    {
        public const string Settings = "Settings";

        private FolderPaths() { }
    }
}
