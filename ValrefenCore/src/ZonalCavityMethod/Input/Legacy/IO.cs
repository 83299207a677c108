/*
 * Turns an XML string into a PelbeZo_FlashTOOLS object with XmlSerializer, reading through an
 * XmlReader that skips comments and whitespace-only nodes. XML that is malformed or does not match
 * the type makes Deserialize throw.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace Valrefen.Core.ZonalCavityMethod.Input.Legacy
{
    public class IO
    {
        public static PelbeZo_FlashTOOLS Deserialize(string content)
        {
            var settings = new XmlReaderSettings();
            settings.IgnoreComments = true;
            settings.IgnoreWhitespace = true;
            var reader = XmlReader.Create(new StringReader(content), settings);
            var serializer = new XmlSerializer(typeof(PelbeZo_FlashTOOLS));
            return (PelbeZo_FlashTOOLS)serializer.Deserialize(reader);
        }
    }
}
