/*
 * Binds a Zone element that gathers one room's inputs and results into a flat set of string
 * children, plus six small element types for the _R and _C layout, spacing and wall-spacing
 * values. Those six share one shape, a Constrained attribute and the element's text, yet each is a
 * separate class bound by its own element name. All values stay unparsed text, so nothing here
 * computes the Calculated_ or RoomCavityRatio values from the inputs or checks their units.
 */
using System.Xml.Serialization;

namespace Valrefen.Core.ZonalCavityMethod.Input.Legacy
{
    /// <summary>
    /// Reads both the element text and a Constrained attribute from one element. For example,
    /// &lt;Layout_R Constrained="x"&gt;4&lt;/Layout_R&gt; gives Constrained "x" and Text "4".
    /// </summary>
    [XmlRoot(ElementName = "Layout_R")]
    public class Layout_R
    {
        /// <summary>
        /// An element without this attribute leaves Constrained null, while Text is still read.
        /// </summary>
        [XmlAttribute(AttributeName = "Constrained")]
        public string Constrained { get; set; }

        [XmlText]
        public string Text { get; set; }
    }

    /// <summary>
    /// Same shape as Layout_R, but a distinct class, so changing one does not affect the other.
    /// </summary>
    [XmlRoot(ElementName = "Layout_C")]
    public class Layout_C
    {
        [XmlAttribute(AttributeName = "Constrained")]
        public string Constrained { get; set; }

        [XmlText]
        public string Text { get; set; }
    }

    /// <summary>
    /// Same attribute-plus-text shape as Layout_R, bound to the Spacing_R element.
    /// </summary>
    [XmlRoot(ElementName = "Spacing_R")]
    public class Spacing_R
    {
        [XmlAttribute(AttributeName = "Constrained")]
        public string Constrained { get; set; }

        [XmlText]
        public string Text { get; set; }
    }

    /// <summary>
    /// Same attribute-plus-text shape as Layout_R, bound to the Spacing_C element.
    /// </summary>
    [XmlRoot(ElementName = "Spacing_C")]
    public class Spacing_C
    {
        [XmlAttribute(AttributeName = "Constrained")]
        public string Constrained { get; set; }

        [XmlText]
        public string Text { get; set; }
    }

    /// <summary>
    /// Same attribute-plus-text shape as Layout_R, bound to the WallSpacing_R element.
    /// </summary>
    [XmlRoot(ElementName = "WallSpacing_R")]
    public class WallSpacing_R
    {
        [XmlAttribute(AttributeName = "Constrained")]
        public string Constrained { get; set; }

        [XmlText]
        public string Text { get; set; }
    }

    /// <summary>
    /// Same attribute-plus-text shape as Layout_R, bound to the WallSpacing_C element.
    /// </summary>
    [XmlRoot(ElementName = "WallSpacing_C")]
    public class WallSpacing_C
    {
        [XmlAttribute(AttributeName = "Constrained")]
        public string Constrained { get; set; }

        [XmlText]
        public string Text { get; set; }
    }

    /// <summary>
    /// Every scalar input and result is a string child element. Only the six _R and _C layout and
    /// spacing members are objects, because they also carry the Constrained attribute.
    /// </summary>
    [XmlRoot(ElementName = "Zone")]
    public class Zone
    {
        /// <summary>
        /// The unit choices are text, and the numeric children below are not converted according to
        /// them within this class.
        /// </summary>
        [XmlElement(ElementName = "Units_Dimensions")]
        public string Units_Dimensions { get; set; }

        [XmlElement(ElementName = "Units_Illuminance")]
        public string Units_Illuminance { get; set; }

        [XmlElement(ElementName = "RoomLength")]
        public string RoomLength { get; set; }

        [XmlElement(ElementName = "RoomWidth")]
        public string RoomWidth { get; set; }

        [XmlElement(ElementName = "RoomHeight")]
        public string RoomHeight { get; set; }

        [XmlElement(ElementName = "WorkplaneHeight")]
        public string WorkplaneHeight { get; set; }

        [XmlElement(ElementName = "SuspensionLength")]
        public string SuspensionLength { get; set; }

        [XmlElement(ElementName = "Reflectance_Ceiling")]
        public string Reflectance_Ceiling { get; set; }

        [XmlElement(ElementName = "Reflectance_Walls")]
        public string Reflectance_Walls { get; set; }

        [XmlElement(ElementName = "Reflectance_Floor")]
        public string Reflectance_Floor { get; set; }

        /// <summary>
        /// CeilingGridSpacing_R and CeilingGridSpacing_C are plain strings, unlike Spacing_R and
        /// Spacing_C, so they cannot carry a Constrained attribute.
        /// </summary>
        [XmlElement(ElementName = "CeilingGridSpacing_R")]
        public string CeilingGridSpacing_R { get; set; }

        [XmlElement(ElementName = "CeilingGridSpacing_C")]
        public string CeilingGridSpacing_C { get; set; }

        [XmlElement(ElementName = "LightLossFactor")]
        public string LightLossFactor { get; set; }

        [XmlElement(ElementName = "Desired_Illuminance")]
        public string Desired_Illuminance { get; set; }

        [XmlElement(ElementName = "Desired_NumberOfLuminaires")]
        public string Desired_NumberOfLuminaires { get; set; }

        [XmlElement(ElementName = "Desired_LightingPowerDensity")]
        public string Desired_LightingPowerDensity { get; set; }

        [XmlElement(ElementName = "CriterionType")]
        public string CriterionType { get; set; }

        /// <summary>
        /// An absent Layout_R element leaves this property null rather than an empty object, so
        /// code reading Layout_R.Text must first check for null; the same holds for the other five
        /// object members.
        /// </summary>
        [XmlElement(ElementName = "Layout_R")]
        public Layout_R Layout_R { get; set; }

        [XmlElement(ElementName = "Layout_C")]
        public Layout_C Layout_C { get; set; }

        [XmlElement(ElementName = "Spacing_R")]
        public Spacing_R Spacing_R { get; set; }

        [XmlElement(ElementName = "Spacing_C")]
        public Spacing_C Spacing_C { get; set; }

        [XmlElement(ElementName = "WallSpacing_R")]
        public WallSpacing_R WallSpacing_R { get; set; }

        [XmlElement(ElementName = "WallSpacing_C")]
        public WallSpacing_C WallSpacing_C { get; set; }

        [XmlElement(ElementName = "CeilingGrid_Apply")]
        public string CeilingGrid_Apply { get; set; }

        [XmlElement(ElementName = "CeilingGrid_Center")]
        public string CeilingGrid_Center { get; set; }

        [XmlElement(ElementName = "Continuous_R")]
        public string Continuous_R { get; set; }

        [XmlElement(ElementName = "Continuous_C")]
        public string Continuous_C { get; set; }

        [XmlElement(ElementName = "NumberOfLamps")]
        public string NumberOfLamps { get; set; }

        [XmlElement(ElementName = "LampLumens")]
        public string LampLumens { get; set; }

        [XmlElement(ElementName = "Luminaire_Wattage")]
        public string Luminaire_Wattage { get; set; }

        [XmlElement(ElementName = "Luminaire_Length")]
        public string Luminaire_Length { get; set; }

        [XmlElement(ElementName = "Luminaire_Width")]
        public string Luminaire_Width { get; set; }

        [XmlElement(ElementName = "Luminaire_Rotation")]
        public string Luminaire_Rotation { get; set; }

        [XmlElement(ElementName = "Luminaire_Shape")]
        public string Luminaire_Shape { get; set; }

        /// <summary>
        /// FilenameIES is stored as text only; nothing here links it to an IES_File entry.
        /// </summary>
        [XmlElement(ElementName = "FilenameIES")]
        public string FilenameIES { get; set; }

        [XmlElement(ElementName = "RoomCavityRatio")]
        public string RoomCavityRatio { get; set; }

        [XmlElement(ElementName = "Reflectance_EffectiveCavity_Ceiling")]
        public string Reflectance_EffectiveCavity_Ceiling { get; set; }

        [XmlElement(ElementName = "Reflectance_EffectiveCavity_Floor")]
        public string Reflectance_EffectiveCavity_Floor { get; set; }

        [XmlElement(ElementName = "CoefficientOfUtilization")]
        public string CoefficientOfUtilization { get; set; }

        /// <summary>
        /// Calculated values are read back from the document just like inputs; this class never
        /// fills them itself.
        /// </summary>
        [XmlElement(ElementName = "Calculated_Illuminance")]
        public string Calculated_Illuminance { get; set; }

        [XmlElement(ElementName = "Calculated_NumberOfLuminaires")]
        public string Calculated_NumberOfLuminaires { get; set; }

        [XmlElement(ElementName = "Calculated_LightingPowerDensity")]
        public string Calculated_LightingPowerDensity { get; set; }

        [XmlElement(ElementName = "SpacingCriteria_R")]
        public string SpacingCriteria_R { get; set; }

        [XmlElement(ElementName = "SpacingCriteria_C")]
        public string SpacingCriteria_C { get; set; }
    }
}
