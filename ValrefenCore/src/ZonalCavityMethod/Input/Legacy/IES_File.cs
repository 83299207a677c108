/*
 * Binds one IES_File XML element: its FileName, FilePath, FileData and ImageURL children each
 * become a string property, and an absent child leaves that property null.
 */
using System.Xml.Serialization;

namespace Valrefen.Core.ZonalCavityMethod.Input.Legacy
{
    [XmlRoot(ElementName = "IES_File")]
    public class IES_File
    {
        [XmlElement(ElementName = "FileName")]
        public string FileName { get; set; }

        [XmlElement(ElementName = "FilePath")]
        public string FilePath { get; set; }

        [XmlElement(ElementName = "FileData")]
        public string FileData { get; set; }

        [XmlElement(ElementName = "ImageURL")]
        public string ImageURL { get; set; }
    }
}
