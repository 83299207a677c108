/*
 * Holds the group, name and parameter for one shared parameter and hands itself to its own
 * SharedParameterFileCreator, which builds the element; that creator's TempPath is the file
 * DeleteTempFile removes.
 */
using System;
using System.IO;

namespace Valrefen.Revit
{
    public class SharedParameterBuilder
    {
        public SharedParameterFileCreator FileCreator { get; } = new();
        public string Group { get; set; }
        public string Name { get; set; }
        public SharedParameter Parameter { get; set; }

        public ElumToolsSharedParameter Parameter2 { get; set; }

        public MatchField MatchField { get; set; }

        /// <summary>
        /// Passes the builder itself, so the creator reads Group, Name and the other properties
        /// from it.
        /// </summary>
        public bool TryBuild(out SharedParameterElement element,
            ShowMissingMode showMissing = ShowMissingMode.Hide,
            Action<ElumToolsSharedParameter> callback = null) =>
            FileCreator.TryCreateElement(this, out element, showMissing, callback);

        public void DeleteTempFile()
        {
            if (File.Exists(FileCreator.TempPath) is true)
                File.Delete(FileCreator.TempPath);
        }
    }
}
