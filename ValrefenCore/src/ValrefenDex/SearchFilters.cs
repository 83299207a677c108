/*
 * Holds three search filter fields, each kept as a single string.
 */
namespace Valrefen.Core.ValrefenDex {
    public class SearchFilters {

        public string ApplicationCategories { get; set; }
        public string MountingTypes { get; set; }
        public string CustomFields { get; set; }
    }
}
