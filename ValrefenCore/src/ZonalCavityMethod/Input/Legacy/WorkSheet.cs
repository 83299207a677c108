/*
 * Declares a set of independent XML-bound classes, each mapping one named element with simple
 * children onto string properties. None of them refers to another, so each can be deserialized on
 * its own or nested under some other parent. Almost every class begins with a Title element. All
 * values, whether measurements, counts, flags or text, remain unparsed strings: an empty child
 * element becomes an empty string, and a missing one leaves the property null.
 */
using System.Xml.Serialization;

namespace Valrefen.Core.ZonalCavityMethod.Input.Legacy
{
    /// <summary>
    /// Three child elements of a Luminaire element. LightLossFactor is held as text, so a value
    /// written as 0,85 stays exactly "0,85", with no decimal separator interpreted.
    /// </summary>
    [XmlRoot(ElementName = "Luminaire")]
    public class Luminaire
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        [XmlElement(ElementName = "ShowLuminaireImage")]
        public string ShowLuminaireImage { get; set; }

        [XmlElement(ElementName = "LightLossFactor")]
        public string LightLossFactor { get; set; }
    }

    /// <summary>
    /// Room dimension children read as text. RoomCavityRatio is just another element here; nothing
    /// in this class derives it from Length, Width, Height, WorkPlaneHeight or SuspensionLength.
    /// </summary>
    [XmlRoot(ElementName = "Geometry")]
    public class Geometry
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        [XmlElement(ElementName = "Length")]
        public string Length { get; set; }

        [XmlElement(ElementName = "Width")]
        public string Width { get; set; }

        [XmlElement(ElementName = "Height")]
        public string Height { get; set; }

        [XmlElement(ElementName = "WorkPlaneHeight")]
        public string WorkPlaneHeight { get; set; }

        [XmlElement(ElementName = "SuspensionLength")]
        public string SuspensionLength { get; set; }

        [XmlElement(ElementName = "RoomCavityRatio")]
        public string RoomCavityRatio { get; set; }
    }

    /// <summary>
    /// Ceiling, Walls and Floor reflectances, the coefficient of utilization and the two effective
    /// cavity reflectances all arrive as independent strings. No relation between them is enforced.
    /// </summary>
    [XmlRoot(ElementName = "Reflectance")]
    public class Reflectance
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        [XmlElement(ElementName = "Ceiling")]
        public string Ceiling { get; set; }

        [XmlElement(ElementName = "Walls")]
        public string Walls { get; set; }

        [XmlElement(ElementName = "Floor")]
        public string Floor { get; set; }

        [XmlElement(ElementName = "CoefficientOfUtilization")]
        public string CoefficientOfUtilization { get; set; }

        [XmlElement(ElementName = "EffectiveCavityReflectance_Ceiling")]
        public string EffectiveCavityReflectance_Ceiling { get; set; }

        [XmlElement(ElementName = "EffectiveCavityReflectance_Floor")]
        public string EffectiveCavityReflectance_Floor { get; set; }
    }

    /// <summary>
    /// Desired and Calculated, the three quantities, the minimum, target and maximum bounds and
    /// three criterion messages are all separate strings. No ordering, such as the minimum not
    /// exceeding the maximum, is checked.
    /// </summary>
    [XmlRoot(ElementName = "Parameters")]
    public class Parameters
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        [XmlElement(ElementName = "Desired")]
        public string Desired { get; set; }

        [XmlElement(ElementName = "Calculated")]
        public string Calculated { get; set; }

        [XmlElement(ElementName = "AverageWorkplaneIlluminance")]
        public string AverageWorkplaneIlluminance { get; set; }

        [XmlElement(ElementName = "NumberOfLuminaires")]
        public string NumberOfLuminaires { get; set; }

        [XmlElement(ElementName = "LightingPowerDensity")]
        public string LightingPowerDensity { get; set; }

        [XmlElement(ElementName = "MinimumAllowable")]
        public string MinimumAllowable { get; set; }

        [XmlElement(ElementName = "Target")]
        public string Target { get; set; }

        [XmlElement(ElementName = "MaximumAllowable")]
        public string MaximumAllowable { get; set; }

        [XmlElement(ElementName = "CriterionMessage_Illuminance")]
        public string CriterionMessage_Illuminance { get; set; }

        [XmlElement(ElementName = "CriterionMessage_NumberOfLuminaires")]
        public string CriterionMessage_NumberOfLuminaires { get; set; }

        [XmlElement(ElementName = "CriterionMessage_LightingPowerDensity")]
        public string CriterionMessage_LightingPowerDensity { get; set; }
    }

    /// <summary>
    /// Layout, spacing, ceiling grid and continuous-run options are each bound by their exact
    /// element name, as text.
    /// </summary>
    [XmlRoot(ElementName = "Constraints")]
    public class Constraints
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        [XmlElement(ElementName = "Rows")]
        public string Rows { get; set; }

        [XmlElement(ElementName = "Columns")]
        public string Columns { get; set; }

        [XmlElement(ElementName = "Layout")]
        public string Layout { get; set; }

        [XmlElement(ElementName = "Spacing")]
        public string Spacing { get; set; }

        [XmlElement(ElementName = "WallSpacing")]
        public string WallSpacing { get; set; }

        [XmlElement(ElementName = "SpacingCriteria")]
        public string SpacingCriteria { get; set; }

        [XmlElement(ElementName = "CeilingGrid")]
        public string CeilingGrid { get; set; }

        [XmlElement(ElementName = "CeilingGridSpacing")]
        public string CeilingGridSpacing { get; set; }

        [XmlElement(ElementName = "ApplyCeilingGrid")]
        public string ApplyCeilingGrid { get; set; }

        [XmlElement(ElementName = "CenterCeilingGrid")]
        public string CenterCeilingGrid { get; set; }

        [XmlElement(ElementName = "ContinuousLuminaires")]
        public string ContinuousLuminaires { get; set; }

        [XmlElement(ElementName = "ContinuousRows")]
        public string ContinuousRows { get; set; }

        /// <summary>
        /// The property and its element name are both spelled ContinuousColums. XmlSerializer
        /// matches names exactly, so a document must use this spelling for the value to be read.
        /// Changing the ElementName string would stop existing documents from binding to this
        /// property.
        /// </summary>
        [XmlElement(ElementName = "ContinuousColums")]
        public string ContinuousColums { get; set; }
    }

    /// <summary>
    /// Lamp count, lumens, wattage and the size values Length, Width, Diameter and Rotation, all as
    /// text. Nothing here ties Diameter, or Length and Width, to a particular Shape value.
    /// </summary>
    [XmlRoot(ElementName = "AdvancedLuminaire")]
    public class AdvancedLuminaire
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        [XmlElement(ElementName = "NumberOfLamps")]
        public string NumberOfLamps { get; set; }

        [XmlElement(ElementName = "LampLumens")]
        public string LampLumens { get; set; }

        [XmlElement(ElementName = "LuminaireWattage")]
        public string LuminaireWattage { get; set; }

        [XmlElement(ElementName = "Length")]
        public string Length { get; set; }

        [XmlElement(ElementName = "Width")]
        public string Width { get; set; }

        [XmlElement(ElementName = "Diameter")]
        public string Diameter { get; set; }

        [XmlElement(ElementName = "Rotation")]
        public string Rotation { get; set; }

        [XmlElement(ElementName = "Shape")]
        public string Shape { get; set; }
    }

    /// <summary>
    /// Binds Title, Dimensions and Illuminance children, all as strings.
    /// </summary>
    [XmlRoot(ElementName = "Units")]
    public class Units
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        /// <summary>
        /// A Dimensions child inside Units binds to this string, not to the Dimensions class below,
        /// because the property's declared type decides the mapping; the two share only the element
        /// name.
        /// </summary>
        [XmlElement(ElementName = "Dimensions")]
        public string Dimensions { get; set; }

        [XmlElement(ElementName = "Illuminance")]
        public string Illuminance { get; set; }
    }

    /// <summary>
    /// Output children are each read as plain strings. Print, Preview, Help and SendEmail hold
    /// whatever text the document contains.
    /// </summary>
    [XmlRoot(ElementName = "Output")]
    public class Output
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        [XmlElement(ElementName = "Print")]
        public string Print { get; set; }

        [XmlElement(ElementName = "Preview")]
        public string Preview { get; set; }

        [XmlElement(ElementName = "Help")]
        public string Help { get; set; }

        [XmlElement(ElementName = "SendEmail")]
        public string SendEmail { get; set; }
    }

    /// <summary>
    /// Unit names and their abbreviations come in parallel pairs, plus DecimalSeparator, all as
    /// text. The pairing exists only in property names; nothing links Feet to Feet_Abbreviation or
    /// checks that both are present.
    /// </summary>
    [XmlRoot(ElementName = "Miscellaneous")]
    public class Miscellaneous
    {
        [XmlElement(ElementName = "DecimalSeparator")]
        public string DecimalSeparator { get; set; }

        [XmlElement(ElementName = "Feet")]
        public string Feet { get; set; }

        [XmlElement(ElementName = "Meters")]
        public string Meters { get; set; }

        [XmlElement(ElementName = "Footcandles")]
        public string Footcandles { get; set; }

        [XmlElement(ElementName = "Lux")]
        public string Lux { get; set; }

        [XmlElement(ElementName = "Degrees")]
        public string Degrees { get; set; }

        [XmlElement(ElementName = "Watts")]
        public string Watts { get; set; }

        [XmlElement(ElementName = "Feet_Abbreviation")]
        public string Feet_Abbreviation { get; set; }

        [XmlElement(ElementName = "Meters_Abbreviation")]
        public string Meters_Abbreviation { get; set; }

        [XmlElement(ElementName = "Footcandles_Abbreviation")]
        public string Footcandles_Abbreviation { get; set; }

        [XmlElement(ElementName = "Lux_Abbreviation")]
        public string Lux_Abbreviation { get; set; }

        [XmlElement(ElementName = "Degrees_Abbreviation")]
        public string Degrees_Abbreviation { get; set; }

        [XmlElement(ElementName = "Watts_Abbreviation")]
        public string Watts_Abbreviation { get; set; }
    }

    /// <summary>
    /// Binds a Dimensions element when it is the root being deserialized, or when it is reached
    /// through a property typed Dimensions. GridSpacing and WallSpacing are strings like the rest.
    /// </summary>
    [XmlRoot(ElementName = "Dimensions")]
    public class Dimensions
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        [XmlElement(ElementName = "Length")]
        public string Length { get; set; }

        [XmlElement(ElementName = "Width")]
        public string Width { get; set; }

        [XmlElement(ElementName = "Height")]
        public string Height { get; set; }

        [XmlElement(ElementName = "GridSpacing")]
        public string GridSpacing { get; set; }

        [XmlElement(ElementName = "WallSpacing")]
        public string WallSpacing { get; set; }
    }

    /// <summary>
    /// Uses the same three element names as Parameters, but is declared separately, so values read
    /// into one class never appear in the other.
    /// </summary>
    [XmlRoot(ElementName = "Results")]
    public class Results
    {
        [XmlElement(ElementName = "AverageWorkplaneIlluminance")]
        public string AverageWorkplaneIlluminance { get; set; }

        [XmlElement(ElementName = "NumberOfLuminaires")]
        public string NumberOfLuminaires { get; set; }

        [XmlElement(ElementName = "LightingPowerDensity")]
        public string LightingPowerDensity { get; set; }
    }

    /// <summary>
    /// Holds a single TooManyLuminaires child element as a string.
    /// </summary>
    [XmlRoot(ElementName = "Drawing")]
    public class Drawing
    {
        [XmlElement(ElementName = "TooManyLuminaires")]
        public string TooManyLuminaires { get; set; }
    }

    /// <summary>
    /// Title, Description, For, By and Date children. Date is a string, so no date format is parsed
    /// or required.
    /// </summary>
    [XmlRoot(ElementName = "PrintedOutput_Miscellaneous")]
    public class PrintedOutput_Miscellaneous
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        [XmlElement(ElementName = "Description")]
        public string Description { get; set; }

        [XmlElement(ElementName = "For")]
        public string For { get; set; }

        [XmlElement(ElementName = "By")]
        public string By { get; set; }

        [XmlElement(ElementName = "Date")]
        public string Date { get; set; }
    }

    /// <summary>
    /// Shares the names NumberOfLamps, LampLumens, LuminaireWattage and LightLossFactor with other
    /// classes in this namespace, and adds IESFileName and IESDescription. The overlap is in names
    /// only; each class is filled independently from its own element.
    /// </summary>
    [XmlRoot(ElementName = "PrintedOutput_Luminaire")]
    public class PrintedOutput_Luminaire
    {
        [XmlElement(ElementName = "Title")]
        public string Title { get; set; }

        [XmlElement(ElementName = "IESFileName")]
        public string IESFileName { get; set; }

        [XmlElement(ElementName = "IESDescription")]
        public string IESDescription { get; set; }

        [XmlElement(ElementName = "NumberOfLamps")]
        public string NumberOfLamps { get; set; }

        [XmlElement(ElementName = "LampLumens")]
        public string LampLumens { get; set; }

        [XmlElement(ElementName = "LuminaireWattage")]
        public string LuminaireWattage { get; set; }

        [XmlElement(ElementName = "LightLossFactor")]
        public string LightLossFactor { get; set; }
    }

}
