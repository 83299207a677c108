/*
 * Holds the three folder paths saved by data contract serialization; a null path makes
 * ValrefenFileSystem fall back to its default folder.
 */
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    public class FileSystemSettings
    {
        [DataMember]
        public string UserLocalTemporaryFolderPath { get; set; }

        [DataMember]
        public string PhotometricDataFolderPath { get; set; }

        [DataMember]
        public string DaylightingDataFolderPath { get; set; }
    }

}
