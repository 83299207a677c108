/*
 * Binds a ToolSettings XML element whose children are mostly flag, text and URL settings stored as
 * raw strings. It also holds one nested Customize element, which is deserialized into the
 * Customize object graph from the same namespace.
 */
using System.Xml.Serialization;

namespace Valrefen.Core.ZonalCavityMethod.Input.Legacy
{
    [XmlRoot(ElementName = "ToolSettings")]
    public class ToolSettings
    {
        /// <summary>
        /// Flags such as this one stay strings, so a value like true or 1 is neither checked nor
        /// converted when the document is read.
        /// </summary>
        [XmlElement(ElementName = "ExternalFilesAreUnicodeEncoded")]
        public string ExternalFilesAreUnicodeEncoded { get; set; }

        [XmlElement(ElementName = "LogoURL")]
        public string LogoURL { get; set; }

        [XmlElement(ElementName = "PrintLogoURL")]
        public string PrintLogoURL { get; set; }

        [XmlElement(ElementName = "BackgroundURL")]
        public string BackgroundURL { get; set; }

        [XmlElement(ElementName = "AllowLuminaireImages")]
        public string AllowLuminaireImages { get; set; }

        [XmlElement(ElementName = "AllowEmailOutput")]
        public string AllowEmailOutput { get; set; }

        [XmlElement(ElementName = "AllowViewParameters")]
        public string AllowViewParameters { get; set; }

        /// <summary>
        /// The only member that is not a string; when the Customize element is absent, the property
        /// stays null.
        /// </summary>
        [XmlElement(ElementName = "Customize")]
        public Customize Customize { get; set; }

        [XmlElement(ElementName = "SenderFromEmail")]
        public string SenderFromEmail { get; set; }

        [XmlElement(ElementName = "SenderFromName")]
        public string SenderFromName { get; set; }

        [XmlElement(ElementName = "ToolName")]
        public string ToolName { get; set; }

        [XmlElement(ElementName = "IconUrl")]
        public string IconUrl { get; set; }

        [XmlElement(ElementName = "PrintPageSize")]
        public string PrintPageSize { get; set; }
    }
}
