/*
 * Holds the export settings for one MaterialMap: the document name, map name and file path as
 * data-contract members, plus an export flag and a target directory.
 */
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public class MapExportSpecvb
    {
        [DataMember(Name = "DocumentName")] private string _DocumentName;
        [DataMember(Name = "MapName")] private string _MapName;
        [DataMember(Name = "FilePath")] private string _FilePath;
        public MaterialMap Map { get; private set; }
        public string DocumentName => _DocumentName;
        public bool Export { get; set; }
        public DirectoryInfo SaveDirectory;
        /// <summary>
        /// Only _DocumentName is filled here, from map.Name. The other fields, Map and
        /// SaveDirectory stay null, and Export stays false.
        /// </summary>
        public MapExportSpecvb(Core.ValrefenFileSystem fs, MaterialMap map)
        {
            _DocumentName = map.Name;

        }

    }

}
