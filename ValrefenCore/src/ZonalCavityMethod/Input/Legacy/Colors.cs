/*
 * Binds a Colors XML element to objects: the root holds a ColorMode attribute and any number of
 * Section children. Each Section has a Name attribute and repeated Color children, and each
 * Color's Type and RemoveAlpha attributes and inner text are read as raw strings.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Valrefen.Core.ZonalCavityMethod.Input.Legacy
{
    [XmlRoot(ElementName = "Color")]
    public class Color
    {
        [XmlAttribute(AttributeName = "Type")]
        public string Type { get; set; }

        [XmlAttribute(AttributeName = "RemoveAlpha")]
        public string RemoveAlpha { get; set; }

        /// <summary>
        /// Receives the Color element's text content as written, with no conversion.
        /// </summary>
        [XmlText]
        public string Text { get; set; }
    }

    [XmlRoot(ElementName = "Section")]
    public class Section
    {
        [XmlElement(ElementName = "Color")]
        public List<Color> Color { get; set; }

        [XmlAttribute(AttributeName = "Name")]
        public string Name { get; set; }
    }

    [XmlRoot(ElementName = "Colors")]
    public class Colors
    {
        [XmlElement(ElementName = "Section")]
        public List<Section> Section { get; set; }

        [XmlAttribute(AttributeName = "ColorMode")]
        public string ColorMode { get; set; }
    }
}
