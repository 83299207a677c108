/*
 * Holds a symbol file's name, node folder and text contents for saving.
 */
namespace Valrefen.Core.ValrefenDex {
    public class SymbolFile {
        public string FileName { get; set; }
        public string Node { get; set; }
        public string FileContents { get; set; }
    }
}
