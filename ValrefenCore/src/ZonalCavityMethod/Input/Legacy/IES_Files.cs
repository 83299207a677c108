/*
 * Binds an IES_Files element: a CalculateFileName attribute plus each IES_File child, listed
 * directly without a wrapper element, in document order.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Valrefen.Core.ZonalCavityMethod.Input.Legacy
{
    [XmlRoot(ElementName = "IES_Files")]
    public class IES_Files
    {
        [XmlElement(ElementName = "IES_File")]
        public List<IES_File> IES_File { get; set; }

        [XmlAttribute(AttributeName = "CalculateFileName")]
        public string CalculateFileName { get; set; }
    }
}
