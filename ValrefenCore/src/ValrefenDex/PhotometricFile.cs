/*
 * Describes one photometric file with its text contents, keywords, metrics and related info.
 * RelativeFilePath joins InstabaseInfo.Node and FileName, so node "a" and "b.ies" give "a/b.ies"
 * on Unix. AbsoluteFilePath prefixes a folder, and both throw NullReferenceException when
 * InstabaseInfo is null.
 */
using System.Collections.Generic;
using System.IO;

namespace Valrefen.Core.ValrefenDex {
    public class PhotometricFile {
        public string FileName { get; set; }
        public string FileContents { get; set; }
        public Dictionary<string, string> Keywords { get; set; }
        public CalulatedMetrics CalculatedMetrics { get; set; }
        public AssociatedFiles AssociatedFiles { get; set; }
        public InstabaseInfo InstabaseInfo { get; set; }
        public SearchFilters SearchFilters { get; set; }
        public string RelativeFilePath => Path.Combine(InstabaseInfo.Node, FileName);
        public string AbsoluteFilePath(string parentFolder) => Path.Combine(parentFolder, RelativeFilePath);
    }
}
