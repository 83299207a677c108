/*
 * Maps a legacy XML document onto classes for XmlSerializer, from the PelbeZo_FlashTOOLS root
 * through FlashIndoor and its Localization section down to the PrintedOutput sections declared
 * here. Every leaf value in these classes is kept as raw text, so values such as Length or
 * NumberOfLuminaires arrive unparsed and any conversion is left to the caller. Each XmlElement or
 * XmlAttribute name must match the document exactly, including case. An element missing from the
 * document leaves its property null.
 */
using System.Xml.Serialization;

namespace Valrefen.Core.ZonalCavityMethod.Input.Legacy;

/// <summary>
/// XmlRoot only takes effect when this type is serialized on its own. When it is nested under
/// Localization, the element name comes from the XmlElement on the property that references it.
/// </summary>
[XmlRoot(ElementName = "PrintedOutput_Geometry")]
public class PrintedOutput_Geometry
{
    [XmlElement(ElementName = "Title")]
    public string Title { get; set; }

    /// <summary>
    /// Length and Width share element names with fields of PrintedOutput_Layout, but each is read
    /// only inside its own parent element, so the two do not clash.
    /// </summary>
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
/// Same pattern as PrintedOutput_Geometry: a flat set of text fields bound by element name.
/// </summary>
[XmlRoot(ElementName = "PrintedOutput_Reflectance")]
public class PrintedOutput_Reflectance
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

[XmlRoot(ElementName = "PrintedOutput_Results")]
public class PrintedOutput_Results
{
    [XmlElement(ElementName = "Title")]
    public string Title { get; set; }

    [XmlElement(ElementName = "AverageWorkplaneIlluminance")]
    public string AverageWorkplaneIlluminance { get; set; }

    [XmlElement(ElementName = "NumberOfLuminaires")]
    public string NumberOfLuminaires { get; set; }

    [XmlElement(ElementName = "LightingPowerDensity")]
    public string LightingPowerDensity { get; set; }
}

[XmlRoot(ElementName = "PrintedOutput_Layout")]
public class PrintedOutput_Layout
{
    [XmlElement(ElementName = "Title")]
    public string Title { get; set; }

    /// <summary>
    /// Rows and Columns are text like every other field, so any arithmetic on them requires parsing
    /// first.
    /// </summary>
    [XmlElement(ElementName = "Rows")]
    public string Rows { get; set; }

    [XmlElement(ElementName = "Columns")]
    public string Columns { get; set; }

    [XmlElement(ElementName = "Width")]
    public string Width { get; set; }

    [XmlElement(ElementName = "Length")]
    public string Length { get; set; }

    [XmlElement(ElementName = "Luminaires")]
    public string Luminaires { get; set; }

    [XmlElement(ElementName = "Layout")]
    public string Layout { get; set; }

    [XmlElement(ElementName = "Spacing")]
    public string Spacing { get; set; }

    [XmlElement(ElementName = "WallSpacing")]
    public string WallSpacing { get; set; }

    [XmlElement(ElementName = "SpacingCriteria")]
    public string SpacingCriteria { get; set; }
}

/// <summary>
/// Acts as a container of named sections. A section missing from the document leaves its property
/// null, so code that reads, for example, PrintedOutput_Results.Title must check the section for
/// null first.
/// </summary>
[XmlRoot(ElementName = "Localization")]
public class Localization
{
    [XmlElement(ElementName = "Luminaire")] public Luminaire Luminaire { get; set; }

    [XmlElement(ElementName = "Geometry")] public Geometry Geometry { get; set; }

    [XmlElement(ElementName = "Reflectance")] public Reflectance Reflectance { get; set; }

    [XmlElement(ElementName = "Parameters")]
    public Parameters Parameters { get; set; }

    [XmlElement(ElementName = "Constraints")]
    public Constraints Constraints { get; set; }

    [XmlElement(ElementName = "AdvancedLuminaire")]
    public AdvancedLuminaire AdvancedLuminaire { get; set; }

    [XmlElement(ElementName = "Units")] public Units Units { get; set; }

    [XmlElement(ElementName = "Output")] public Output Output { get; set; }

    [XmlElement(ElementName = "Miscellaneous")]
    public Miscellaneous Miscellaneous { get; set; }

    [XmlElement(ElementName = "Dimensions")]
    public Dimensions Dimensions { get; set; }

    [XmlElement(ElementName = "Results")] public Results Results { get; set; }

    [XmlElement(ElementName = "Drawing")] public Drawing Drawing { get; set; }

    [XmlElement(ElementName = "PrintedOutput_Miscellaneous")]
    public PrintedOutput_Miscellaneous PrintedOutput_Miscellaneous { get; set; }

    [XmlElement(ElementName = "PrintedOutput_Luminaire")]
    public PrintedOutput_Luminaire PrintedOutput_Luminaire { get; set; }

    [XmlElement(ElementName = "PrintedOutput_Geometry")]
    public PrintedOutput_Geometry PrintedOutput_Geometry { get; set; }

    [XmlElement(ElementName = "PrintedOutput_Reflectance")]
    public PrintedOutput_Reflectance PrintedOutput_Reflectance { get; set; }

    [XmlElement(ElementName = "PrintedOutput_Results")]
    public PrintedOutput_Results PrintedOutput_Results { get; set; }

    [XmlElement(ElementName = "PrintedOutput_Layout")]
    public PrintedOutput_Layout PrintedOutput_Layout { get; set; }

    /// <summary>
    /// Language is read from an attribute on the Localization element itself, not from a child
    /// element.
    /// </summary>
    [XmlAttribute(AttributeName = "Language")]
    public string Language { get; set; }
}

/// <summary>
/// Sits between the root and Localization. The serializer treats each of its four children as
/// optional.
/// </summary>
[XmlRoot(ElementName = "FlashIndoor")]
public class FlashIndoor
{
    [XmlElement(ElementName = "ToolSettings")]
    public ToolSettings ToolSettings { get; set; }

    [XmlElement(ElementName = "Zone")] public Zone Zone { get; set; }

    [XmlElement(ElementName = "Colors")] public Colors Colors { get; set; }

    [XmlElement(ElementName = "Localization")]
    public Localization Localization { get; set; }
}

/// <summary>
/// This is the root type to pass to XmlSerializer. The document's outermost element must be named
/// PelbeZo_FlashTOOLS, or deserialization fails.
/// </summary>
[XmlRoot(ElementName = "PelbeZo_FlashTOOLS")]
public class PelbeZo_FlashTOOLS
{
    [XmlElement(ElementName = "IES_Files")]
    public IES_Files IES_Files { get; set; }

    [XmlElement(ElementName = "FlashIndoor")]
    public FlashIndoor FlashIndoor { get; set; }

    /// <summary>
    /// InstanceKey is an attribute of the root element and, like every other value here, is kept as
    /// an unvalidated string.
    /// </summary>
    [XmlAttribute(AttributeName = "InstanceKey")]
    public string InstanceKey { get; set; }
}
