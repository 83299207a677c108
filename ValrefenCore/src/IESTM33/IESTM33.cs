/*
 * Holds an IES TM-33-23 dataset as a tree of property-only classes rooted at IESTM33: one Header,
 * an optional Luminaire and Equipment, and a list of Emitter records, each with its own optional
 * measurement blocks. Each class carries attributes for two serializers. DataContract and
 * DataMember, including IsRequired, drive DataContractSerializer, while XmlElement, XmlAttribute,
 * XmlText and XmlRoot drive XmlSerializer, and each serializer ignores the other's attributes.
 * Leaf records such as IntData, Illum, Tilt and ChannelMult keep their numbers in attributes and
 * element text. No class holds logic, so the count fields and the list lengths are read
 * independently and nothing here relates them.
 */
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Valrefen.Core.IESTM33
{
	/// <summary>
	/// Data structure for IES TM-33-23 datasets.
	/// </summary>
	[DataContract]
	public class IESTM33
	{
		/// <summary>
		/// XmlSerializer names the root element IESTM33 after this class, since it has no XmlRoot.
		/// IsRequired is enforced only by DataContractSerializer, which rejects a document that
		/// lacks Version or Header. XmlSerializer just leaves a missing element as null.
		/// </summary>
		[DataMember(IsRequired = true)]
		public string Version { get; set; }
		[DataMember(IsRequired = true)]
		public Header Header { get; set; }
		[DataMember]
		public Luminaire Luminaire { get; set; }
		[DataMember]
		public Equipment Equipment { get; set; }
		/// <summary>
		/// A luminaire may have several emitters (Luminaire.NumEmitter); XmlSerializer reads every
		/// Emitter element into this list.
		/// </summary>
		[DataMember(IsRequired = true)]
		[XmlElement(ElementName = "Emitter")]
		public List<Emitter> Emitter { get; set; }
		[DataMember]
		public CustomData CustomData { get; set; }
	}

	/// <summary>
	/// Identifies the report and its source. String members whose elements are absent stay null,
	/// and GTIN, being int?, also stays null rather than becoming 0.
	/// </summary>
	[DataContract]
	public class Header
	{
		[DataMember]
		public string Manufacturer { get; set; }
		[DataMember]
		public string CatalogNumber { get; set; }
		[DataMember]
		public int? GTIN { get; set; }
		[DataMember(IsRequired = true)]
		public string Description { get; set; }
		[DataMember(IsRequired = true)]
		public string Laboratory { get; set; }
		[DataMember(IsRequired = true)]
		public string ReportNumber { get; set; }
		/// <summary>
		/// ReportDate and DocumentCreationDate are non-nullable DateTime values, so when
		/// XmlSerializer finds no element the value is DateTime.MinValue, and the element text must
		/// be in xs:dateTime form to parse.
		/// </summary>
		[DataMember(IsRequired = true)]
		public System.DateTime ReportDate { get; set; }
		[DataMember]
		public string DocumentCreator { get; set; }
		[DataMember]
		public System.DateTime DocumentCreationDate { get; set; }
		[DataMember(IsRequired = true)]
		public string UniqueIdentifier { get; set; }
		[DataMember]
		public string Comment { get; set; }
		[DataMember]
		public string Reference { get; set; }
		[DataMember]
		public string MoreInfoURI { get; set; }
	}

	[DataContract]
	public class Luminaire
	{
		[DataMember(IsRequired = true)]
		public Dimensions Dimensions { get; set; }
		[DataMember]
		public string Shape { get; set; }
		/// <summary>
		/// Nothing checks this count against the Emitter elements read into IESTM33.
		/// </summary>
		[DataMember(IsRequired = true)]
		public int NumEmitter { get; set; }
	}

	/// <summary>
	/// All three are non-nullable doubles, so under XmlSerializer a missing element reads as 0, the
	/// same value as a dimension measured as zero.
	/// </summary>
	[DataContract]
	public class Dimensions
	{
		[DataMember(IsRequired = true)]
		public double Length { get; set; }
		[DataMember(IsRequired = true)]
		public double Width { get; set; }
		[DataMember(IsRequired = true)]
		public double Height { get; set; }
	}

	/// <summary>
	/// Each instrument block is optional and independent of the others, so any combination may be
	/// present, and absent ones stay null.
	/// </summary>
	[DataContract]
	public class Equipment
	{
		[DataMember]
		public Gonioradiometer Gonioradiometer { get; set; }
		[DataMember]
		public IntegratingSphere IntegratingSphere { get; set; }
		[DataMember]
		public Spectroradiometer Spectroradiometer { get; set; }
	}

	[DataContract]
	public class Gonioradiometer
	{
		[DataMember(IsRequired = true)]
		public string Type { get; set; }
		[DataMember]
		public string MeasurementEquipment { get; set; }
	}

	[DataContract]
	public class IntegratingSphere
	{
		[DataMember(IsRequired = true)]
		public string MeasurementEquipment { get; set; }
	}

	[DataContract]
	public class Spectroradiometer
	{
		[DataMember(IsRequired = true)]
		public string MeasurementEquipment { get; set; }
		/// <summary>
		/// BandwidthFWHM is nullable and stays null when absent, but BandwidthCorrected is a plain
		/// bool, so an absent element reads as false.
		/// </summary>
		[DataMember]
		public decimal? BandwidthFWHM { get; set; }
		[DataMember]
		public bool BandwidthCorrected { get; set; }
		[DataMember]
		public string BandwidthMethod { get; set; }
	}

	/// <summary>
	/// One emitter's record. Only Quantity, Description and InputWattage are marked required, and
	/// that applies only under DataContractSerializer. Every measurement block below is an optional
	/// reference left null when its element is absent, so consumers check each one before use.
	/// </summary>
	[DataContract]
	public class Emitter
	{
		[DataMember(IsRequired = true)]
		public int? Quantity { get; set; }
		[DataMember(IsRequired = true)]
		public string Description { get; set; }
		[DataMember]
		public string CatalogNumber { get; set; }
		[DataMember]
		public decimal? RatedLumens { get; set; }
		/// <summary>
		/// Decimal keeps the digits written in the file exactly, so 12.3 stays 12.3 rather than
		/// becoming the nearest binary double.
		/// </summary>
		[DataMember(IsRequired = true)]
		public decimal InputWattage { get; set; }
		[DataMember]
		public decimal? PowerFactor { get; set; }
		[DataMember]
		public decimal? BallastFactor { get; set; }
		[DataMember]
		public TiltAngles TiltAngles { get; set; }
		[DataMember]
		public ColorTemperature ColorTemperature { get; set; }
		[DataMember]
		public ColorRendering ColorRendering { get; set; }
		[DataMember]
		public decimal? Duv { get; set; }
		[DataMember]
		public decimal? SPRatio { get; set; }
		[DataMember]
		public DataGeneration DataGeneration { get; set; }
		[DataMember]
		public LuminousData LuminousData { get; set; }
		[DataMember]
		public RadiantData RadiantData { get; set; }
		[DataMember]
		public PhotonData PhotonData { get; set; }
		[DataMember]
		public SpectralData SpectralData { get; set; }
		[DataMember]
		public AngularColor AngularColor { get; set; }
		[DataMember]
		public IllumData IllumData { get; set; }
		[DataMember]
		public IrradData IrradData { get; set; }
		[DataMember]
		public PFDData PFDData { get; set; }
		[DataMember]
		public SpecIrradData SpecIrradData { get; set; }
		[DataMember]
		public Channels Channels { get; set; }
		[DataMember]
		public EmissionAreas EmissionAreas { get; set; }
		[DataMember]
		public EmitterCenter EmitterCenter { get; set; }
		[DataMember]
		public Regulatory Regulatory { get; set; }
	}

	/// <summary>
	/// XmlElement on the Tilt list makes each Tilt element sit directly inside TiltAngles with no
	/// wrapper. NumberAngles is read as its own element and is not compared with the list length
	/// here.
	/// </summary>
	[DataContract]
	public class TiltAngles
	{
		[DataMember(IsRequired = true)]
		public int NumberAngles { get; set; }
		[DataMember(IsRequired = true)]
		[XmlElement(ElementName = "Tilt")]
		public List<Tilt> Tilt { get; set; }
	}

	/// <summary>
	/// Maps &lt;Tilt angle="15"&gt;0.98&lt;/Tilt&gt; to Angle 15 and Value 0.98. XmlRoot only names
	/// the element when Tilt is itself the serialization root; inside TiltAngles the name comes
	/// from the list's XmlElement. Without DataContract, DataContractSerializer would write its
	/// properties as child elements instead of an attribute and text.
	/// </summary>
	[XmlRoot(ElementName = "Tilt")]
	public class Tilt
	{
		[XmlAttribute(AttributeName = "angle")]
		public double Angle { get; set; }
		[XmlText]
		public double Value { get; set; }
	}

	/// <summary>
	/// All three values are optional, and nothing here requires FixedCCT or the MinCCT and MaxCCT
	/// pair, or relates Min to Max.
	/// </summary>
	[DataContract]
	public class ColorTemperature
	{
		[DataMember]
		public int? FixedCCT { get; set; }
		[DataMember]
		public int? MinCCT { get; set; }
		[DataMember]
		public int? MaxCCT { get; set; }
	}

	[DataContract]
	public class ColorRendering
	{
		[DataMember]
		public CIE_CRI CIE_CRI { get; set; }
		[DataMember]
		public IES_TM30 IES_TM30 { get; set; }
	}

	[DataContract]
	public class CIE_CRI
	{
		/// <summary>
		/// Under XmlSerializer a missing Ra or R9 element leaves the value null, and IsRequired
		/// only takes effect under DataContractSerializer.
		/// </summary>
		[DataMember(IsRequired = true)]
		public int? Ra { get; set; }
		[DataMember]
		public int? R9 { get; set; }
	}

	/// <summary>
	/// Besides Rf and Rg, holds sixteen numbered Rfh values and sixteen numbered Rcsh values, each
	/// a separate optional int? matched to an element of the same name, so any subset may be
	/// present.
	/// </summary>
	[DataContract]
	public class IES_TM30
	{
		[DataMember(IsRequired = true)]
		public int? Rf { get; set; }
		[DataMember(IsRequired = true)]
		public int? Rg { get; set; }
		[DataMember]
		public int? Rfh01 { get; set; }
		[DataMember]
		public int? Rfh02 { get; set; }
		[DataMember]
		public int? Rfh03 { get; set; }
		[DataMember]
		public int? Rfh04 { get; set; }
		[DataMember]
		public int? Rfh05 { get; set; }
		[DataMember]
		public int? Rfh06 { get; set; }
		[DataMember]
		public int? Rfh07 { get; set; }
		[DataMember]
		public int? Rfh08 { get; set; }
		[DataMember]
		public int? Rfh09 { get; set; }
		[DataMember]
		public int? Rfh10 { get; set; }
		[DataMember]
		public int? Rfh11 { get; set; }
		[DataMember]
		public int? Rfh12 { get; set; }
		[DataMember]
		public int? Rfh13 { get; set; }
		[DataMember]
		public int? Rfh14 { get; set; }
		[DataMember]
		public int? Rfh15 { get; set; }
		[DataMember]
		public int? Rfh16 { get; set; }
		[DataMember]
		public int? Rcsh01 { get; set; }
		[DataMember]
		public int? Rcsh02 { get; set; }
		[DataMember]
		public int? Rcsh03 { get; set; }
		[DataMember]
		public int? Rcsh04 { get; set; }
		[DataMember]
		public int? Rcsh05 { get; set; }
		[DataMember]
		public int? Rcsh06 { get; set; }
		[DataMember]
		public int? Rcsh07 { get; set; }
		[DataMember]
		public int? Rcsh08 { get; set; }
		[DataMember]
		public int? Rcsh09 { get; set; }
		[DataMember]
		public int? Rcsh10 { get; set; }
		[DataMember]
		public int? Rcsh11 { get; set; }
		[DataMember]
		public int? Rcsh12 { get; set; }
		[DataMember]
		public int? Rcsh13 { get; set; }
		[DataMember]
		public int? Rcsh14 { get; set; }
		[DataMember]
		public int? Rcsh15 { get; set; }
		[DataMember]
		public int? Rcsh16 { get; set; }
	}
	
	/// <summary>
	/// The three flags are plain bools that read as false when absent. Laboratory is optional here
	/// even though its own members are all marked required.
	/// </summary>
	[DataContract]
	public class DataGeneration
	{
		[DataMember]
		public bool Simulation { get; set; }
		[DataMember]
		public Laboratory Laboratory { get; set; }
		[DataMember]
		public bool IntensityScaling { get; set; }
		[DataMember]
		public bool AngleInterpolation { get; set; }
	}

	
	[DataContract]
	public class Laboratory
	{
		[DataMember(IsRequired = true)]
		public string Certification { get; set; }
		[DataMember(IsRequired = true)]
		public string ApprovalBody { get; set; }
		[DataMember(IsRequired = true)]
		public string ApprovalScope { get; set; }
		/// <summary>
		/// A single MeasUncertainty reference, not a list.
		/// </summary>
		[DataMember(IsRequired = true)]
		public MeasUncertainty MeasUncertainty { get; set; }
	}

	[DataContract]
	public class MeasUncertainty
	{
		[DataMember(IsRequired = true)]
		public string MeasurementType { get; set; }
		[DataMember(IsRequired = true)]
		public decimal? Uncertainty { get; set; }
	}

	[DataContract]
	public class LuminousData
	{
		[DataMember(IsRequired = true)]
		public LuminousIntensity LuminousIntensity { get; set; }
		[DataMember]
		public decimal? LuminousFlux { get; set; }
	}

	[DataContract]
	public class LuminousIntensity
	{
		[DataMember(IsRequired = true)]
		public bool AbsolutePhotometry { get; set; }
		[DataMember]
		public string Symm { get; set; }
		[DataMember]
		public decimal? Multiplier { get; set; }
		/// <summary>
		/// NumberMeasured is int? here, so an absent element reads as null. RadiantIntensity and
		/// PhotonIntensity declare it as int, so there an absent element reads as 0.
		/// </summary>
		[DataMember(IsRequired = true)]
		public int? NumberMeasured { get; set; }
		[DataMember(IsRequired = true)]
		public int NumberHorz { get; set; }
		[DataMember(IsRequired = true)]
		public int NumberVert { get; set; }
		/// <summary>
		/// Each IntData element becomes one list entry in document order, with no wrapper element.
		/// The list length comes from the XML alone and is not checked against NumberHorz,
		/// NumberVert or NumberMeasured.
		/// </summary>
		[DataMember(IsRequired = true)]
		[XmlElement(ElementName = "IntData")]
		public List<IntData> IntensityData { get; set; }
	}

	[DataContract]
	public class RadiantData
	{
		[DataMember(IsRequired = true)]
		public decimal? MinWavelength { get; set; }
		[DataMember(IsRequired = true)]
		public decimal? MaxWavelength { get; set; }
		[DataMember(IsRequired = true)]
		public RadiantIntensity RadiantIntensity { get; set; }
		[DataMember]
		public decimal? RadiantFlux { get; set; }
	}

	[DataContract]
	public class RadiantIntensity
	{
		/// <summary>
		/// A nullable bool keeps three states after reading: true, false, or null when the element
		/// is absent. The explicit null initializer matches the default.
		/// </summary>
		[DataMember]
		public bool? Absolute { get; set; } = null;
		[DataMember]
		public string Symm { get; set; }
		[DataMember]
		public decimal? Multiplier { get; set; }
		[DataMember(IsRequired = true)]
		public int NumberMeasured { get; set; }
		[DataMember(IsRequired = true)]
		public int NumberHorz { get; set; }
		[DataMember(IsRequired = true)]
		public int NumberVert { get; set; }
		[DataMember(IsRequired = true)]
		[XmlElement(ElementName = "IntData")]
		public List<IntData> IntensityData { get; set; }
	}

	[DataContract]
	public class PhotonData
	{
		/// <summary>
		/// MinWavelength and MaxWavelength are int? here but decimal? in RadiantData, so a
		/// fractional value such as 380.5 cannot be parsed into this class.
		/// </summary>
		[DataMember(IsRequired = true)]
		public int? MinWavelength { get; set; }
		[DataMember(IsRequired = true)]
		public int? MaxWavelength { get; set; }
		[DataMember(IsRequired = true)]
		public PhotonIntensity PhotonIntensity { get; set; }
		/// <summary>
		/// PhotonFlux is non-nullable, so an absent element reads as 0, unlike RadiantFlux and
		/// LuminousFlux, which stay null.
		/// </summary>
		[DataMember]
		public decimal PhotonFlux { get; set; }
	}

	[DataContract]
	public class PhotonIntensity
	{
		[DataMember]
		public bool? Absolute { get; set; }
		[DataMember]
		public string Symm { get; set; }
		[DataMember]
		public decimal? Multiplier { get; set; }
		[DataMember(IsRequired = true)]
		public int NumberMeasured { get; set; }
		[DataMember(IsRequired = true)]
		public int NumberHorz { get; set; }
		[DataMember(IsRequired = true)]
		public int NumberVert { get; set; }
		[DataMember(IsRequired = true)]
		[XmlElement(ElementName = "IntData")]
		public List<IntData> IntensityData { get; set; }
	}

	/// <summary>
	/// Either spectral block may appear alone, and both stay null when their elements are absent.
	/// </summary>
	[DataContract]
	public class SpectralData
	{
		[DataMember]
		public EmitterSpectral EmitterSpectral { get; set; }

		[DataMember]
		public AngularSpectral AngularSpectral { get; set; }
	}

	[DataContract]
	public class EmitterSpectral
	{
		[DataMember]
		public string EmitterName { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberWavelength { get; set; }
		[DataMember]
		public decimal? Multiplier { get; set; }
		[DataMember]
		public bool Normalized { get; set; }
		[DataMember]
		public int? Timestamp { get; set; }
		/// <summary>
		/// Each PwrData element becomes one entry in document order, with no wrapper.
		/// NumberWavelength is read separately and is not compared with this count.
		/// </summary>
		[DataMember]
		[XmlElement(ElementName = "PwrData")]
		public List<PwrData> PwrData { get; set; }
		/// <summary>
		/// Quantum and Normalized are plain bools that read as false when absent, while Timestamp
		/// and Multiplier stay null.
		/// </summary>
		[DataMember]
		public bool Quantum { get; set; }
	}

	[DataContract]
	public class AngularSpectral
	{
		[DataMember]
		public bool Absolute { get; set; }
		[DataMember]
		public string Symm { get; set; }
		[DataMember]
		public decimal? Multiplier { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberMeasured { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberHorz { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberVert { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberWavelength { get; set; }
		/// <summary>
		/// Shares IntData with the intensity blocks, so each entry carries only the h and v
		/// attributes and a double in its text.
		/// </summary>
		[DataMember(IsRequired = true)]
		[XmlElement(ElementName = "IntData")]
		public List<IntData> IntensityData { get; set; }
	}

	[DataContract]
	public class AngularColor
	{
		[DataMember]
		public bool Absolute { get; set; }
		[DataMember]
		public string Symm { get; set; }
		[DataMember]
		public decimal? Multiplier { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberMeasured { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberHorz { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberVert { get; set; }
		/// <summary>
		/// Each ColorData element sits directly inside AngularColor and is added in document order.
		/// NumberHorz and NumberVert are not checked against the count.
		/// </summary>
		[DataMember(IsRequired = true)]
		[XmlElement(ElementName = "ColorData")]
		public List<ColorData> ColorData { get; set; }
	}

	/// <summary>
	/// Maps &lt;ColorData h="0" v="45" x="0.45" y="0.41"&gt;1.0&lt;/ColorData&gt; to its five
	/// properties. Unlike the other leaf records it also has DataContract and DataMember, so
	/// DataContractSerializer writes these members under their property names, such as
	/// horizontalAngle, not the attribute names.
	/// </summary>
	[DataContract]
	[XmlRoot(ElementName = "ColorData")]
	public class ColorData
	{
		[DataMember]
		[XmlAttribute(AttributeName = "h")]
		public double horizontalAngle { get; set; }
		[DataMember]
		[XmlAttribute(AttributeName = "v")]
		public double verticalAngle { get; set; }
		[DataMember]
		[XmlAttribute(AttributeName = "x")]
		public double X { get; set; }
		[DataMember]
		[XmlAttribute(AttributeName = "y")]
		public double Y { get; set; }
		/// <summary>
		/// Value is decimal while the coordinates are double, so its text is parsed with decimal
		/// rules and keeps its written digits.
		/// </summary>
		[DataMember]
		[XmlText]
		public decimal Value { get; set; }
	}

	/// <summary>
	/// Maps &lt;PwrData w="550"&gt;0.82&lt;/PwrData&gt; to w 550 and Value 0.82, and both are
	/// decimal.
	/// </summary>
	[DataContract]
	[XmlRoot(ElementName = "PwrData")]
	public class PwrData
	{
		[DataMember]
		[XmlAttribute(AttributeName = "w")]
		public decimal w { get; set; }
		[DataMember]
		[XmlText]
		public decimal Value { get; set; }
	}

	[DataContract]
	public class IllumData
	{
		/// <summary>
		/// Absolute is a plain bool that reads as false when absent, while Multiplier stays null.
		/// </summary>
		[DataMember]
		public bool Absolute { get; set; }
		[DataMember]
		public decimal? Multiplier { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberPlanes { get; set; }
		/// <summary>
		/// PlaneData is written as a repeated "PlaneData" element, one per plane. NumberPlanes
		/// should match the count.
		/// </summary>
		[DataMember(IsRequired = true)]
		[XmlElement(ElementName = "PlaneData")]
		public List<PlaneData> PlaneData { get; set; }
	}

	[DataContract]
	public class IrradData
	{
		[DataMember]
		public bool Absolute { get; set; }
		[DataMember]
		public string Symm { get; set; }
		[DataMember]
		public decimal? Multiplier { get; set; }
		[DataMember(IsRequired = true)]
		public decimal? MinWavelength { get; set; }
		[DataMember(IsRequired = true)]
		public decimal? MaxWavelength { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberPlanes { get; set; }
		/// <summary>
		/// Unlike IllumData, PlaneData here is a single reference without XmlElement, so
		/// XmlSerializer reads one PlaneData child element, and NumberPlanes has no list to count
		/// against.
		/// </summary>
		[DataMember(IsRequired = true)]
		public PlaneData PlaneData { get; set; }
	}

	[DataContract]
	public class PlaneData
	{
		/// <summary>
		/// PlaneNormal has no XmlElement, so it is read from a child element named PlaneNormal
		/// whose x, y and z attributes fill it. It stays null when that element is absent.
		/// </summary>
		[DataMember]
		public PlaneNormal PlaneNormal { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberMeasured { get; set; }
		/// <summary>
		/// Each Illum element becomes one entry in document order. NumberMeasured is not compared
		/// with the count.
		/// </summary>
		[DataMember(IsRequired = true)]
		[XmlElement(ElementName = "Illum")]
		public List<Illum> Illum { get; set; }
	}

	/// <summary>
	/// Maps &lt;Illum x="1" y="2" z="0"&gt;350&lt;/Illum&gt; to X 1, Y 2, Z 0 and Illuminance 350.
	/// </summary>
	[XmlRoot(ElementName = "Illum")]
	public class Illum
	{
		[XmlAttribute(AttributeName = "x")]
		public double X { get; set; }
		[XmlAttribute(AttributeName = "y")]
		public double Y { get; set; }
		[XmlAttribute(AttributeName = "z")]
		public double Z { get; set; }
		[XmlText]
		public double Illuminance { get; set; }
	}

	/// <summary>
	/// Has attributes only and no text, so &lt;PlaneNormal x="0" y="0" z="1"/&gt; fills it, and any
	/// missing attribute reads as 0.
	/// </summary>
	[XmlRoot(ElementName = "PlaneNormal")]
	public class PlaneNormal
	{
		[XmlAttribute(AttributeName = "x")]
		public double X { get; set; }
		[XmlAttribute(AttributeName = "y")]
		public double Y { get; set; }
		[XmlAttribute(AttributeName = "z")]
		public double Z { get; set; }
	}

	[DataContract]
	public class PFDData
	{
		[DataMember]
		public bool Absolute { get; set; }
		[DataMember]
		public decimal? Multiplier { get; set; }
		[DataMember(IsRequired = true)]
		public decimal? MinWavelength { get; set; }
		[DataMember(IsRequired = true)]
		public decimal? MaxWavelength { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberPlanes { get; set; }
		/// <summary>
		/// Same single-plane shape as IrradData, read from one PlaneData child element.
		/// </summary>
		[DataMember(IsRequired = true)]
		public PlaneData PlaneData { get; set; }
	}

	[DataContract]
	public class SpecIrradData
	{
		[DataMember]
		public bool Absolute { get; set; }
		[DataMember]
		public decimal? Multiplier { get; set; }
		[DataMember(IsRequired = true)]
		public int? NumberPlanes { get; set; }
		[DataMember(IsRequired = true)]
		public PlaneData PlaneData { get; set; }
	}

	[DataContract]
	public class Channels
	{
		[DataMember (IsRequired = true)]
		public int? NumberChannels { get; set; }
		/// <summary>
		/// Each ChannelMult element is kept as its own entry in document order, so two entries with
		/// the same name both remain, and nothing here merges them.
		/// </summary>
		[DataMember(IsRequired = true)]
		[XmlElement(ElementName = "ChannelMult")]
		public List<ChannelMult> ChannelMult { get; set; }

	}

	/// <summary>
	/// The name attribute fills Name, which stays null when absent. The element text fills Value.
	/// </summary>
	[XmlRoot(ElementName = "ChannelMult")]
	public class ChannelMult
	{
		[XmlAttribute(AttributeName = "name")]
		public string Name { get; set; }
		[XmlText]
		public double Value { get; set; }
	}

	/// <summary>
	/// Shared by all three intensity blocks and by AngularSpectral. &lt;IntData h="90"
	/// v="30"&gt;1250.5&lt;/IntData&gt; yields HorizontalAngle 90, VerticalAngle 30 and Intensity
	/// 1250.5. A missing h or v attribute reads as 0, the same value as a real zero angle.
	/// </summary>
	[XmlRoot(ElementName = "IntData")]
	public class IntData
	{
		[XmlAttribute(AttributeName = "h")]
		public double HorizontalAngle { get; set; }
		[XmlAttribute(AttributeName = "v")]
		public double VerticalAngle { get; set; }
		[XmlText]
		public double Intensity { get; set; }
	}
}
