/*
 * Parses a ValrefenDex payload into entities, materials, and photometric, image and symbol files,
 * and writes those files to disk. Parse turns any failure into an instance carrying one error
 * instead of throwing, so callers check HasErrors or ErrorMessage; an empty input returns null
 * instead. SaveAll writes photometric, then image, then symbol files, each under its Node
 * subfolder, and every path goes through GetPathInFolder, which throws when the result would fall
 * outside the target folder.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Valrefen.Core.Serialization;
using Newtonsoft.Json;
using SixLabors.ImageSharp;
using SixLabors.ImageSharp.PixelFormats;

namespace Valrefen.Core.ValrefenDex {
    public class ValrefenDexData {
        /// <summary>
        /// Starts empty on every new instance; CreateWithErrors fills it.
        /// </summary>
        public List<ValrefenDexError> Errors { get; set; } = new();
        public List<Entity> Entities { get; set; } = new();
        public List<Material> Materials { get; set; } = new();
        public List<PhotometricFile> PhotometricFiles { get; set; } = new();
        public List<ImageFile> ImageFiles { get; set; } = new();
        public List<SymbolFile> SymbolFiles { get; set; } = new();
        public string ValrefenDex { get; set; }

        /// <summary>
        /// Null or empty input returns null, not an error instance, so callers must check for both.
        /// </summary>
        public static ValrefenDexData Parse(string contents) {
            try {
                if (string.IsNullOrEmpty(contents))
                    return null;
                var deserializer = new ValrefenDataContractSerializer<ValrefenDexData>() { PropagateExceptions = true, UseSerializationObjectWrapper = false};
                return deserializer.Deserialize(contents).DataObject;
            }
            catch (System.Exception ex) {
                // ValrefenDexError's first argument is the code, so this error prints as
                // "ValrefenDexError:    Could not parse ValrefenDex.    " followed by the
                // exception text.
                return CreateWithErrors(new ValrefenDexError("Could not parse ValrefenDex.", ex.ToString()));
            }
        }

        /// <summary>
        /// Called with no errors it returns an instance whose HasErrors is false.
        /// </summary>
        public static ValrefenDexData CreateWithErrors(params ValrefenDexError[] errors) {
            var result = new ValrefenDexData();
            result.Errors.AddRange(errors);
            return result;
        }

        /// <summary>
        /// True only when Errors is non-null and holds at least one entry.
        /// </summary>
        public bool HasErrors => Errors is { Count: > 0 };

        /// <summary>
        /// Example: two errors give their two ToString lines joined by Environment.NewLine; no
        /// errors give null.
        /// </summary>
        public string ErrorMessage {
            get {
                if (!HasErrors) return null;
                var errorStrings = Errors.Select(e => e.ToString());
                return string.Join(System.Environment.NewLine, errorStrings);
            }
        }

        public ProjectParameters ProjectParameters { get; set; }

        /// <summary>
        /// Save calculation, image, and symbol files to a folder
        /// </summary>
        /// <param name="parentFolder"></param>
        public bool SaveAll(DirectoryInfo parentFolder) {
            // The && short-circuits, so a failed photometric save skips the image and symbol
            // saves, and files already written stay on disk.
            return (SavePhotometricFiles(parentFolder) && SaveImageFiles(parentFolder) && SaveSymbolFiles(parentFolder));
        }

        /// <summary>
        /// Save all the photometric files from the ValrefenDexData to a folder
        /// </summary>
        /// <param name="parentFolder"></param>
        public bool SavePhotometricFiles(DirectoryInfo parentFolder) {
            try {
                // A null list counts as success.
                if (PhotometricFiles is null) return true;
                foreach (var photometricFile in PhotometricFiles) {
                    // The path is checked before the subfolder is created, so a Node that would
                    // escape the folder throws first; the catch then logs and returns false, and
                    // files written by earlier iterations remain.
                    var filePath = GetPathInFolder(parentFolder, photometricFile.InstabaseInfo.Node, photometricFile.FileName);
                    // The subfolder must exist before WriteAllText; a null InstabaseInfo throws
                    // here and is reported as false.
                    parentFolder.CreateSubdirectory(photometricFile.InstabaseInfo.Node);
                    File.WriteAllText(filePath, photometricFile.FileContents);
                }
                return true;
            }
            catch (System.Exception ex) {
                ex.Log("Could not save photometric files from ValrefenDex.");
                return false;
            }
        }

        public bool SaveImageFiles(DirectoryInfo parentFolder) {
            try {
                if (ImageFiles is null) return true;
                foreach (var imageFile in ImageFiles) {
                    var fileName = GetPathInFolder(parentFolder, imageFile.Node, imageFile.FileName);
                    parentFolder.CreateSubdirectory(imageFile.Node);
                    // FileContents is base64; the decoded bytes are loaded as Rgba32 pixels, and
                    // ImageSharp chooses the output format from the file name's extension when
                    // saving.
                    using var inputStream = new MemoryStream(System.Convert.FromBase64String(imageFile.FileContents));
                    var image = Image.Load<Rgba32>(inputStream);
                    image.Save(fileName);
                }
                return true;
            }
            catch (System.Exception ex) {
                ex.Log("Could not save photometric files from ValrefenDex.");
                return false;
            }
        }

        public bool SaveSymbolFiles(DirectoryInfo parentFolder) {
            try {
                if (SymbolFiles is null) return true;
                foreach (var symbolFile in SymbolFiles) {
                    // Uses the same folder check and ordering as the photometric save.
                    var filePath = GetPathInFolder(parentFolder, symbolFile.Node, symbolFile.FileName);
                    parentFolder.CreateSubdirectory(symbolFile.Node);
                    File.WriteAllText(filePath, symbolFile.FileContents);
                }
                return true;
            }
            catch (System.Exception ex) {
                ex.Log("Could not save photometric files from ValrefenDex.");
                return false;
            }
        }
        public bool HasPhotometricFiles => PhotometricFiles is { Count: > 0 };

        /// <summary>
        /// Builds folder/node/fileName as a full path and rejects any result outside the folder. A
        /// separator is appended to the base first, so the prefix test cannot match a sibling such
        /// as "out2" for base "out". Example: base "/data/out" with node "../x" resolves to
        /// "/data/x/a.ies", which does not start with "/data/out/", so it throws IOException. The
        /// comparison ignores case only on Windows.
        /// </summary>
        private static string GetPathInFolder(DirectoryInfo folder, string node, string fileName) {
            var basePath = Path.GetFullPath(folder.FullName);
            if (!Path.EndsInDirectorySeparator(basePath))
                basePath += Path.DirectorySeparatorChar;
            var relativePath = Path.Combine(node, fileName);
            var fullPath = Path.GetFullPath(Path.Combine(basePath, relativePath));
            var comparison = System.OperatingSystem.IsWindows() ? System.StringComparison.OrdinalIgnoreCase : System.StringComparison.Ordinal;
            if (!fullPath.StartsWith(basePath, comparison))
                throw new IOException("Path is outside of the target folder: " + relativePath);
            return fullPath;
        }
    }
}
