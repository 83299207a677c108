/*
 * Binds a Customize XML element that holds repeated Command and Content children. Each child is
 * identified by a UniqueName attribute and carries child elements for URLs, X and Y position text
 * and help text. XmlSerializer fills these in, and every value stays an unparsed string.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Valrefen.Core.ZonalCavityMethod.Input.Legacy
{
    [XmlRoot(ElementName = "Command")]
    public class Command
    {
        [XmlElement(ElementName = "Type")]
        public string Type { get; set; }

        [XmlElement(ElementName = "URL")]
        public string URL { get; set; }

        /// <summary>
        /// UniqueName comes from an attribute on the Command element, while all its sibling values
        /// come from child elements.
        /// </summary>
        [XmlAttribute(AttributeName = "UniqueName")]
        public string UniqueName { get; set; }

        [XmlElement(ElementName = "ContentURL_Default")]
        public string ContentURL_Default { get; set; }

        [XmlElement(ElementName = "ContentURL_RollOver")]
        public string ContentURL_RollOver { get; set; }

        [XmlElement(ElementName = "ContentURL_Press")]
        public string ContentURL_Press { get; set; }

        [XmlElement(ElementName = "X")]
        public string X { get; set; }

        [XmlElement(ElementName = "Y")]
        public string Y { get; set; }

        [XmlElement(ElementName = "HelpText")]
        public string HelpText { get; set; }
    }

    [XmlRoot(ElementName = "Content")]
    public class Content
    {
        [XmlElement(ElementName = "ContentURL")]
        public string ContentURL { get; set; }

        [XmlElement(ElementName = "X")]
        public string X { get; set; }

        [XmlElement(ElementName = "Y")]
        public string Y { get; set; }

        [XmlElement(ElementName = "HelpText")]
        public string HelpText { get; set; }

        [XmlAttribute(AttributeName = "UniqueName")]
        public string UniqueName { get; set; }
    }

    [XmlRoot(ElementName = "Customize")]
    public class Customize
    {
        /// <summary>
        /// Because XmlElement sits on a list, each Command child appears directly inside Customize
        /// with no wrapper element around the group. The Content list below works the same way.
        /// </summary>
        [XmlElement(ElementName = "Command")]
        public List<Command> Command { get; set; }

        [XmlElement(ElementName = "Content")]
        public List<Content> Content { get; set; }
    }
}
