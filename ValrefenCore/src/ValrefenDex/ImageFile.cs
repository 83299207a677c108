/*
 * Holds an image whose FileContents SaveImageFiles decodes as base64 and writes under Node.
 */
namespace Valrefen.Core.ValrefenDex {
    public class ImageFile {
        public int FileId { get; set; }
        public string FileName { get; set; }
        public string Node { get; set; }
        public string FileContents { get; set; }
    }
}
