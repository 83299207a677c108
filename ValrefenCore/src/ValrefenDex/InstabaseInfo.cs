/*
 * Holds descriptive strings; Node names the subfolder used for photometric file paths and saves.
 */
namespace Valrefen.Core.ValrefenDex {
    public class InstabaseInfo {
        public string Name { get; set; }
        public string Node { get; set; }
        public string Date { get; set; }
        public string Version { get; set; }
        public string MoreInformationURL { get; set; }
    }
}
