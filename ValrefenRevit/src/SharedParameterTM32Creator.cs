/*
 * Builds the TM-32-24 luminaire parameter file beside the user's shared parameter file and lists
 * every parameter definition it should hold, by overriding two members of
 * SharedParameterFileCreator. DefineFileInfo works out the path from the directory of
 * ApplicationData.SharedParametersFileInfo plus a fixed file name, stores it in File and returns
 * it. AddNewParametersToFile makes one AddParameter call per definition, passing one of the twelve
 * group-name constants declared here, a SharedParameter member, a SpecTypeId, the flags true and
 * true, and a description. The calls are grouped region by region, so their order is the order in
 * which definitions reach AddParameter.
 */
using System.IO;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB.Structure;

namespace Valrefen.Revit
{
    /// <summary>
    /// Creates a shared parameter TM-32 file that contains parameters from TM-32-24 standard.
    /// </summary>
    public class SharedParameterTM32Creator : SharedParameterFileCreator
    {
        /// <summary>
        /// The name of a group of parameters used for electrical classification.
        /// </summary>
        public const string ElectricalRequiredGroupName = "Electrical - Required";

        /// <summary>
        /// The name of a group of parameters used for acoustics classification.
        /// </summary>
        public const string AcousticsOptionalGroupName = "Acoustics - Optional";

        /// <summary>
        /// The name of a group of parameters used for electrical classification.
        /// </summary>
        public const string ElectricalOptionalGroupName = "Electrical - Optional";

        /// <summary>
        /// The name of a group of parameters used for emergency lighting classification.
        /// </summary>
        public const string EmergencyOptionalGroupName = "Emergency - Optional";

        /// <summary>
        /// The name of a group of parameters used for general metadata of luminaire.
        /// </summary>
        public const string GeneralRequiredGroupName = "General - Required";

        /// <summary>
        /// The name of a group of parameters used for general metadata of luminaire.
        /// </summary>
        public const string GeneralOptionalGroupName = "General - Optional";

        /// <summary>
        /// The name of a group of parameters used for maintenance of luminaire.
        /// </summary>
        public const string MaintenanceOptionalGroupName = "Maintenance - Optional";

        /// <summary>
        /// The name of a group of parameters used for mechanical classification.
        /// </summary>
        public const string MechanicalRequiredGroupName = "Mechanical - Required";

        /// <summary>
        /// The name of a group of parameters used for mechanical classification.
        /// </summary>
        public const string MechanicalOptionalGroupName = "Mechanical - Optional";

        /// <summary>
        /// The name of a group of parameters used for mounting classification.
        /// </summary>
        public const string MountingRequiredGroupName = "Mounting - Required";

        /// <summary>
        /// The name of a group of parameters used for photometric classification.
        /// </summary>
        public const string PhotometricRequiredGroupName = "Photometric - Required";

        /// <summary>
        /// The name of a group of parameters used for photometric classification.
        /// </summary>
        public const string PhotometricOptionalGroupName = "Photometric - Optional";

        /// <summary>
        /// The TM-32 shared parameter file, placed beside the Shared Parameter file
        /// </summary>
        public FileInfo File { get; set; }

        /// <summary>
        /// Only chains to the base constructor; File is not assigned here and keeps its default of
        /// null until DefineFileInfo runs.
        /// </summary>
        public SharedParameterTM32Creator() : base()
        {

        }

        /// <summary>
        /// Sets the filepath according to the location of Shared Parameter file
        /// </summary>
        /// <returns></returns>
        protected override FileInfo DefineFileInfo()
        {
            // The path depends on ApplicationData.SharedParametersFileInfo, so that property must
            // already hold a FileInfo when this override is called, otherwise reading its
            // directory fails inside GetFilePah.
            string filePath = GetFilePah();

            // FileInfo only wraps the path and neither creates nor opens anything, so the target
            // file need not exist yet; File.Exists tells whether it does.
            File = new FileInfo(filePath);

            // Returns the very instance just stored, so the property and the return value point at
            // one object until File is reassigned through its public setter.
            return File;
        }

        /// <summary>
        /// Sets the filepath according to the location of Shared Parameter file
        /// </summary>
        /// <returns></returns>
        private static string GetFilePah()
        {
            // The name is fixed, so for a given shared parameter directory every call yields the
            // same path, and repeated runs target the same file.
            string fileName = "TM-32-24.txt";

            // Puts the file in the shared parameter file's directory: with DirectoryName D:\Data
            // the result is D:\Data\TM-32-24.txt. If SharedParametersFileInfo is null, reading
            // DirectoryName throws NullReferenceException.
            return Path.Combine(ApplicationData.SharedParametersFileInfo.DirectoryName, fileName);
        }

        /// <summary>
        /// Appends definition file with new parameters of TM-32-24 standard
        /// </summary>
        protected override void AddNewParametersToFile()
        {
            #region Acoustics definitions

            // Every call in this method has the same shape: group constant, SharedParameter
            // member, SpecTypeId, the two flags, which are true and true in every call, then the
            // description. The absorption table holds values per frequency, so it is stored as one
            // Text value, whereas the average that follows is a single Number.
            AddParameter(AcousticsOptionalGroupName, SharedParameter.AcousticAbsorptionTable, SpecTypeId.String.Text, true, true,
                "The sound absorption coefficient (ISO 354:2003) presented in table depending on frequencies in the human hearable range.");

            AddParameter(AcousticsOptionalGroupName, SharedParameter.AcousticAbsorptionAverage, SpecTypeId.Number, true, true,
                "Acoustic absorption in average over the audible range.");

            #endregion Acoustics

            #region Electrical Required definitions

            // Electrical Required entries: dimmability is a YesNo flag, the dimmer protocol is
            // Text and the dimming range is a plain Number, so the range carries no unit of its
            // own.
            AddParameter(ElectricalRequiredGroupName, SharedParameter.Dimmable, SpecTypeId.Boolean.YesNo, true, true,
                "Determines whether the luminaire is dimmable.");

            AddParameter(ElectricalRequiredGroupName, SharedParameter.DimmingMethodProtocol, SpecTypeId.String.Text, true, true,
                "Determines which dimmer type is applicable for the luminaire.");

            AddParameter(ElectricalRequiredGroupName, SharedParameter.DimmingRange, SpecTypeId.Number, true, true,
                "Determines which range of dimming is possible for luminaire.");


            // Whether the LED module can be swapped is a YesNo flag; its description is only the
            // short phrase given here.
            AddParameter(ElectricalRequiredGroupName, SharedParameter.LEDModuleReplaceable, SpecTypeId.Boolean.YesNo, true, true,
                "led module replaceable");

            // The light source kind (LED, fluorescent and so on) is free Text, so no fixed list of
            // lamp types is enforced by the spec.
            AddParameter(ElectricalRequiredGroupName, SharedParameter.LightSource, SpecTypeId.String.Text, true, true,
                "Type of light source (e.g., fluorescent, LED, HID). Also known as lamp.");


            // ApparentPower is chosen because the description states the value in volt-amperes;
            // VoltageNominal just below uses ElectricalPotential so it gets voltage units.
            AddParameter(ElectricalRequiredGroupName, SharedParameter.RatedInputPower, SpecTypeId.ApparentPower, true, true,
                "Input power consumed by the light source(s), control gear and control circuit in or associated with a luminaire including any standby power when the luminaire is turned on. Measured in volt-amperes (VA).");

            AddParameter(ElectricalRequiredGroupName, SharedParameter.VoltageNominal, SpecTypeId.ElectricalPotential, true, true,
                "Nominal voltage at which the product operates normally as specified by the supplier or manufacturer.");

            #endregion Electrical Required definitions

            #region Electrical Optional definitions

            // Electrical Optional entries: most are YesNo flags for parts a luminaire may ship
            // with, or Text descriptions, and unit-bearing specs appear only where a physical
            // quantity is measured.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.ControlFeature, SpecTypeId.String.Text, true, true,
                "Description of Control Elements and Features.");

            AddParameter(ElectricalOptionalGroupName, SharedParameter.Controlgear, SpecTypeId.String.Text, true, true,
                "Type of control gear, which is required to control the electrical operation of the light source(s).");

            // Controlgearincluded says whether the gear ships with the luminaire, while
            // Controlgearrequired below says whether it is needed at all; both are YesNo.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.Controlgearincluded, SpecTypeId.Boolean.YesNo, true, true,
                "Shipped with or without ballast.");

            AddParameter(ElectricalOptionalGroupName, SharedParameter.Controlgearrequired, SpecTypeId.Boolean.YesNo, true, true,
                "States if control gear is necessary.");

            AddParameter(ElectricalOptionalGroupName, SharedParameter.Controlinterface, SpecTypeId.String.Text, true, true,
                "Determines which communication or control interface is indicated for the luminaire or sensing device.");

            // InrushCurrent and Nominalcurrent both use the Current spec, so both are held in the
            // same electrical current units.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.InrushCurrent, SpecTypeId.Current, true, true,
                "Initial current after turning on. Base for quantity of luminaires per fuse or similar.");

            // The drive type is Text meant to hold one of the codes in the description, such as CC
            // or CV; the spec itself accepts any string.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.LEDDriveType, SpecTypeId.String.Text, true, true,
                "CC, CV, or N/A.");

            // Secondary voltage shares ElectricalPotential with VoltageNominal, so a value such as
            // the 24V in the description is entered as a voltage, not as text.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.LEDSecondaryVoltage, SpecTypeId.ElectricalPotential, true, true,
                "i.e. 12V, 24V, 48V");

            AddParameter(ElectricalOptionalGroupName, SharedParameter.LightSourceIncluded, SpecTypeId.Boolean.YesNo, true, true,
                "States whether the luminaire is supplied with light source");

            AddParameter(ElectricalOptionalGroupName, SharedParameter.Nominalcurrent, SpecTypeId.Current, true, true,
                "Electrical nominal current");

            // Frequency uses ElectricalFrequency, so a mains value is entered in frequency units
            // rather than as a plain number.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.Nominalfrequency, SpecTypeId.ElectricalFrequency, true, true,
                "Nominal frequency at which the product operates normally as specified by the supplier or manufacturer.");

            // Controls' idle consumption uses ApparentPower like RatedInputPower, whereas
            // Radiationpower further down uses ElectricalPower, so the two sit in different unit
            // types.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.Powerconsumptionofthecontrols, SpecTypeId.ApparentPower, true, true,
                "Power consumption of the detector with the light switched off and without motion detection / presence detection (idle state).");

            // Power factor is a ratio of active to apparent power, so it is a unitless Number; a
            // value such as 0.9 is stored as given.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.PowerFactor, SpecTypeId.Number, true, true,
                "Ratio of the amount of the active power to the apparent power at 100% load. See also IEC 80000-6:2008.");

            // String.Url marks the value as a link rather than plain text, the same spec used for
            // ManufacturerURL and EPDURL.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.Productdatasheet, SpecTypeId.String.Url, true, true,
                "product data sheet");


            AddParameter(ElectricalOptionalGroupName, SharedParameter.Radiationpower, SpecTypeId.ElectricalPower, true, true,
                "radiation power");

            // Socket type is Text, so a base designation is stored as written.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.SocketType, SpecTypeId.String.Text, true, true,
                "A device which mechanically supports and provides electrical connections for a compatible electric light source. See also IEC60061:2018.");


            // Through wiring is only a YesNo flag; the maximum current mentioned in its
            // description has no separate field here.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.ThroughWiring, SpecTypeId.Boolean.YesNo, true, true,
                "Determines whether the luminaire is suitable for through wiring with the indication of the maximum current.");


            // Voltage type is Text expected to hold AC, DC or UC as listed, and is kept apart from
            // the numeric VoltageNominal.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.VoltagetypeACDCUC, SpecTypeId.String.Text, true, true,
                "AC Alternating Current / DC Direct Current / UC Universal Current (Alternating or Direct Current).");

            // The With... entries from here to the end of the group are all YesNo flags, one per
            // item that may be included with the luminaire.
            AddParameter(ElectricalOptionalGroupName, SharedParameter.WithConnectingCable, SpecTypeId.Boolean.YesNo, true, true,
                "Determines whether the product involves connecting cable.");

            AddParameter(ElectricalOptionalGroupName, SharedParameter.WithDimmer, SpecTypeId.Boolean.YesNo, true, true,
                "Determines whether the luminaire has a dimmer included.");

            AddParameter(ElectricalOptionalGroupName, SharedParameter.WithPowerPlug, SpecTypeId.Boolean.YesNo, true, true,
                "Determines whether the luminaire includes a power plug.");

            AddParameter(ElectricalOptionalGroupName, SharedParameter.WithSensor, SpecTypeId.Boolean.YesNo, true, true,
                "Determines whether the luminaire contains an integrated sensing device.");

            AddParameter(ElectricalOptionalGroupName, SharedParameter.WithStarter, SpecTypeId.Boolean.YesNo, true, true,
                "The luminaire has a starter");

            AddParameter(ElectricalOptionalGroupName, SharedParameter.WithSwitch, SpecTypeId.Boolean.YesNo, true, true,
                "Determines whether the luminaire has a switch included.");

            #endregion Electrical Optional definitions

            #region Emergency Optional definitions

            // Emergency Optional entries: BatteryCapacity is a plain Number, so its ampere-hour
            // unit lives only in the description, while BatteryVoltage uses ElectricalPotential.
            AddParameter(EmergencyOptionalGroupName, SharedParameter.BatteryCapacity, SpecTypeId.Number, true, true,
                " Ampre-hours");

            AddParameter(EmergencyOptionalGroupName, SharedParameter.BatteryType, SpecTypeId.String.Text, true, true,
                "Battery type, Cell type.");

            AddParameter(EmergencyOptionalGroupName, SharedParameter.BatteryVoltage, SpecTypeId.ElectricalPotential, true, true,
                "0");

            // EmergencyLightingCapable and EmergencyUnitIntegrated are both YesNo; the two type
            // fields between them are Text.
            AddParameter(EmergencyOptionalGroupName, SharedParameter.EmergencyLightingCapable, SpecTypeId.Boolean.YesNo, true, true,
                "Indicates whether emergency lighting is integral.");

            AddParameter(EmergencyOptionalGroupName, SharedParameter.EmergencyLightingLightSourceType, SpecTypeId.String.Text, true, true,
                "Light source type of an additional separate emergency light source within the luminaire.");

            AddParameter(EmergencyOptionalGroupName, SharedParameter.EmergencyLightingType, SpecTypeId.String.Text, true, true,
                "Product type for an application of the emergency lighting. Dedicated to emergency luminaires only");

            AddParameter(EmergencyOptionalGroupName, SharedParameter.EmergencyUnitIntegrated, SpecTypeId.Boolean.YesNo, true, true,
                "Indicates if emergency lighting is integrated. Combined luminaire for standard and emergency lighting with one or multiple Light Distribution Curves.");

            #endregion Emergency Optional definitions


            #region General Required definitions

            // General Required entries: the housing and luminous-area sizes all use Length, so the
            // project's length units apply to them.
            AddParameter(GeneralRequiredGroupName, SharedParameter.Description, SpecTypeId.String.Text, true, true,
                "Description or comments");

            AddParameter(GeneralRequiredGroupName, SharedParameter.Diameter, SpecTypeId.Length, true, true,
                "Overall Diameter of the housing of the luminaire or sensing device.");

            AddParameter(GeneralRequiredGroupName, SharedParameter.DiameterofLuminousArea, SpecTypeId.Length, true, true,
                "Diameter of the light circular shape aperture on the luminaire. Also indicated in the photometric file IES and LDT");

            // Height, Length and Width are tied to the z, y and x axes by their descriptions,
            // independent of how the luminaire is oriented.
            AddParameter(GeneralRequiredGroupName, SharedParameter.Height, SpecTypeId.Length, true, true,
                "Height of the housing of the luminaire or sensing device. Corresponds to z-axis. This definition is regardless of orientation of luminaires.");

            AddParameter(GeneralRequiredGroupName, SharedParameter.HeightofLuminousArea, SpecTypeId.Length, true, true,
                "The height of the luminous box of the luminaire. Also indicated in the photometric file.");

            // LastUpdated is Text, so the date and time are kept as written rather than as a time
            // value.
            AddParameter(GeneralRequiredGroupName, SharedParameter.LastUpdated, SpecTypeId.String.Text, true, true,
                "Last file update time and date");

            AddParameter(GeneralRequiredGroupName, SharedParameter.Length, SpecTypeId.Length, true, true,
                "Length of the housing of the luminaire or sensing device. Corresponds to y-axis. This definition is regardless of orientation of luminaires.");

            AddParameter(GeneralRequiredGroupName, SharedParameter.LengthofLuminousArea, SpecTypeId.Length, true, true,
                "The length of the luminous box of the luminaire. Also indicated in the photometric file.");

            // Manufacturer and ProductName are Text, and ManufacturerURL between them is a Url.
            AddParameter(GeneralRequiredGroupName, SharedParameter.Manufacturer, SpecTypeId.String.Text, true, true,
                "Manufacturer of product");

            AddParameter(GeneralRequiredGroupName, SharedParameter.ManufacturerURL, SpecTypeId.String.Url, true, true,
                "Web URL of manufacturer website");

            AddParameter(GeneralRequiredGroupName, SharedParameter.ProductName, SpecTypeId.String.Text, true, true,
                "Luminaire name or brand name of product");

            // Width is defined against the C0-C180 plane of the light distribution curve, and
            // WidthofLuminousArea below follows the same convention.
            AddParameter(GeneralRequiredGroupName, SharedParameter.Width, SpecTypeId.Length, true, true,
                "Width of the housing of the luminaire or sensing device. Width is set parallel to the C0- C180 plane. Corresponds to the x-axis and with 0° horizontal of the Light Distribution Curve. This definition is regardless of orientation of luminaires.");

            AddParameter(GeneralRequiredGroupName, SharedParameter.WidthofLuminousArea, SpecTypeId.Length, true, true,
                "Width is parallel to the C0- C180 plane. Aligned with the X axis and with 0° horizontal");

            #endregion General Required definitions

            #region General Optional definitions

            // General Optional entries: Depth is a Length for the hidden mounting part of recessed
            // or flush luminaires.
            AddParameter(GeneralOptionalGroupName, SharedParameter.Depth, SpecTypeId.Length, true, true,
                "Required minimum installation depth, height of the invisible / hidden mounting part of the luminaire (for recessed or flush mount).");

            // EPDAvailable and EPDURL form a pair: a YesNo flag plus the link to the declaration.
            AddParameter(GeneralOptionalGroupName, SharedParameter.EPDAvailable, SpecTypeId.Boolean.YesNo, true, true,
                "Environmental product declarations available.");

            AddParameter(GeneralOptionalGroupName, SharedParameter.EPDURL, SpecTypeId.String.Url, true, true,
                "Environmental product declarations web URL");

            // Housing colour is Text, so either a colour name or a RAL number fits.
            AddParameter(GeneralOptionalGroupName, SharedParameter.HousingColor, SpecTypeId.String.Text, true, true,
                "The name of color of the housing or RAL number.");

            // Reference.Material makes the value point at a material rather than a typed name, the
            // same spec SealingMaterial uses later.
            AddParameter(GeneralOptionalGroupName, SharedParameter.HousingMaterial, SpecTypeId.Reference.Material, true, true,
                "Material of luminaire housing");

            AddParameter(GeneralOptionalGroupName, SharedParameter.ProductFamily, SpecTypeId.String.Text, true, true,
                "Manufacturer specific product GeneralOptionalGroupNames or modular systems. Luminaire name or brand name of product.");

            // ProjectedLife is a Time value, so the operating hours in its description are
            // expressed through that spec's units.
            AddParameter(GeneralOptionalGroupName, SharedParameter.ProjectedLife, SpecTypeId.Time, true, true,
                "Projected operational hours.");


            // QuickShip is a YesNo flag and QuickShipTerms right after it holds the terms as Text.
            AddParameter(GeneralOptionalGroupName, SharedParameter.QuickShip, SpecTypeId.Boolean.YesNo, true, true,
                "Quick ship available");

            AddParameter(GeneralOptionalGroupName, SharedParameter.QuickShipTerms, SpecTypeId.String.Text, true, true,
                "Quick shipping terms from manufacturer.");

            // Radius is a Length used for circular luminaires, alongside the Diameter entry in the
            // required group.
            AddParameter(GeneralOptionalGroupName, SharedParameter.Radius, SpecTypeId.Length, true, true,
                "The radius of a circular luminaire.");

            #endregion General Optional definitions

            #region Maintenance Optional definitions


            // Maintenance Optional entries: five access clearances follow, one per side (bottom,
            // front, left, right, top), each a Length.
            AddParameter(MaintenanceOptionalGroupName, SharedParameter.AccessClearanceBottom, SpecTypeId.Length, true, true,
                "Access required for maintenance of this item");

            AddParameter(MaintenanceOptionalGroupName, SharedParameter.AccessClearanceFront, SpecTypeId.Length, true, true,
                "Access required for maintenance of this item.");

            AddParameter(MaintenanceOptionalGroupName, SharedParameter.AccessClearanceLeft, SpecTypeId.Length, true, true,
                "Access required for maintenance of this item.");

            AddParameter(MaintenanceOptionalGroupName, SharedParameter.AccessClearanceRight, SpecTypeId.Length, true, true,
                "Access required for maintenance of this item.");

            AddParameter(MaintenanceOptionalGroupName, SharedParameter.AccessClearanceTop, SpecTypeId.Length, true, true,
                "Access required for maintenance of this item.");

            AddParameter(MaintenanceOptionalGroupName, SharedParameter.BatteryExchangePossible, SpecTypeId.Boolean.YesNo, true, true,
                "0");

            // BurnInTime uses Time, like ProjectedLife, so both share time units.
            AddParameter(MaintenanceOptionalGroupName, SharedParameter.BurnInTime, SpecTypeId.Time, true, true,
                "Burn in time for the used light source technology.");

            // CircuitNumber is a Number.
            AddParameter(MaintenanceOptionalGroupName, SharedParameter.CircuitNumber, SpecTypeId.Number, true, true,
                "Serial number for circuit.");

            // Lamp survival factor is a plain Number; per its description 1 means no light loss
            // from source failure, so lower values mean more loss.
            AddParameter(MaintenanceOptionalGroupName, SharedParameter.LampSurvivalFactor, SpecTypeId.Number, true, true,
                "The lamp survival factor depends on the service lifetime of a light source. LSF=1 is saying that there will be no loss of light because of light source failure.");
            #endregion Maintenance Optional definitions

            #region Mechanical Required definitions

            // The only Mechanical Required entry uses Int.Integer, so only whole counts of
            // light-emitting surfaces can be stored.
            AddParameter(MechanicalRequiredGroupName, SharedParameter.NumberofLightoutputs, SpecTypeId.Int.Integer, true, true,
                 "Number of plane surfaces with light output.");

            #endregion Mechanical definitions

            #region Mechanical Optional definitions

            // Mechanical Optional entries: temperatures in this group use ElectricalTemperature,
            // as do OperationTemperature, RatedAmbientTemerature and TemperatureonLightAperture
            // further down.
            AddParameter(MechanicalOptionalGroupName, SharedParameter.AmbientTemperature, SpecTypeId.ElectricalTemperature, true, true,
                "Ambient temperature range.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.Coveringofinsulationnotallowed, SpecTypeId.Boolean.YesNo, true, true,
                "Covering of Insulation in a ceiling is not allowed for the luminaire.");

            // Three cut-out sizes follow: a diameter for round holes and a length and width for
            // rectangular ones, all Length.
            AddParameter(MechanicalOptionalGroupName, SharedParameter.CuttingoutDiameter, SpecTypeId.Length, true, true,
                "Diameter of the cut-out hole (for recessed or flush mount).");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.CuttingoutLength, SpecTypeId.Length, true, true,
                "Length of the cut-out hole (for recessed or flush mount).");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.CuttingoutWidth, SpecTypeId.Length, true, true,
                 "Width of the cut-out hole (for recessed or flush mount).");

            // DriveOverRated is a YesNo flag, like the WalkOverRated and VehicleRollover flags
            // later in this group.
            AddParameter(MechanicalOptionalGroupName, SharedParameter.DriveOverRated, SpecTypeId.Boolean.YesNo, true, true,
                "Specific application class for ground recessed luminaries according temperature limits, dimensions and static load resistance in kN according to EN 60598-2-13:2017.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.Flexible, SpecTypeId.Boolean.YesNo, true, true,
                "The Luminaire body is flexible");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.HalogenFree, SpecTypeId.Boolean.YesNo, true, true,
                "States whether the product is halogen-free according IEC 61249-2-21:2004.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.LuminaireHousingShape3D, SpecTypeId.String.Text, true, true,
                "Three-dimensional simplified shape of luminaire or sensing device.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.MinimumClearance, SpecTypeId.Length, true, true,
                "Describes the minimum required distance of the luminaire housing to other objects.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.OperationTemperature, SpecTypeId.ElectricalTemperature, true, true,
                "Normal operating temp of item");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.RatedAmbientTemerature, SpecTypeId.ElectricalTemperature, true, true,
                "Ambient temperature range.");

            // Humidity range is Text, so a low and high percentage are kept together in one
            // string.
            AddParameter(MechanicalOptionalGroupName, SharedParameter.RelativeHumidityRange, SpecTypeId.String.Text, true, true,
                "The relative humidity of environment that enables product to function.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.RequiredRecessDepth, SpecTypeId.Length, true, true,
                "Required minimum installation depth, height of the invisible / hidden mounting part of the luminaire (for recessed or flush mount).");

            // Sealing material is a material reference, matching HousingMaterial in the general
            // group.
            AddParameter(MechanicalOptionalGroupName, SharedParameter.SealingMaterial, SpecTypeId.Reference.Material, true, true,
                "Material of the sealing of a luminaire.");

            // Shipping height, length and width are Length and ShippingWeight uses Weight, the
            // same spec as the unpacked Weight at the end of this group.
            AddParameter(MechanicalOptionalGroupName, SharedParameter.ShippingHeight, SpecTypeId.Length, true, true,
                "Height of the packed luminaire or sensing device as it is shipped.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.ShippingLength, SpecTypeId.Length, true, true,
                "Length of the packed luminaire or sensing device as it is shipped.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.ShippingWeight, SpecTypeId.Weight, true, true,
                "Weight of the shipping package of the luminaire or sensing device.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.ShippingWidth, SpecTypeId.Length, true, true,
                "Width of the packed luminaire or sensing device as it is shipped.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.Siliconefree, SpecTypeId.Boolean.YesNo, true, true,
                "States whether the luminaire is silicon-free.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.TemperatureonLightAperture, SpecTypeId.ElectricalTemperature, true, true,
                "Average temperature of light emitting surface of a luminaire.");

            // Maximum and minimum ceiling thickness form a pair of Length values bounding the
            // ceilings a recessed luminaire fits.
            AddParameter(MechanicalOptionalGroupName, SharedParameter.Thicknessofceilingmaximum, SpecTypeId.Length, true, true,
                "The maximum thickness of the ceiling for recessed installation");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.Thicknessofceilingminimum, SpecTypeId.Length, true, true,
                "The minimum thickness of the ceiling for recessed or flush mount.");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.VehicleRollover, SpecTypeId.Boolean.YesNo, true, true,
                "0");

            AddParameter(MechanicalOptionalGroupName, SharedParameter.WalkOverRated, SpecTypeId.Boolean.YesNo, true, true,
                "0");


            // Weight of the unpacked product; it uses the same Weight spec as ShippingWeight, so
            // both are in the same units.
            AddParameter(MechanicalOptionalGroupName, SharedParameter.Weight, SpecTypeId.Weight, true, true,
                "Weight of the luminaire or sensing device.");

            #endregion Mechanical Optional definitions

            #region Mounting Required definitions

            // The only Mounting Required entry; mounting type is Text, so no fixed set of mounting
            // kinds is enforced.
            AddParameter(MountingRequiredGroupName, SharedParameter.MountingType, SpecTypeId.String.Text, true, true,
                "Type of mounting used for the luminaire or sensing device.");

            #endregion Mounting Required definitions

            #region Photometric Required definitions

            // Colour rendering index is Int.Integer, so values are whole numbers such as 80 or 90.
            AddParameter(PhotometricRequiredGroupName, SharedParameter.ColorRenderingIndex, SpecTypeId.Int.Integer, true, true,
                "The ability of a source to render color correctly.");

            #endregion Photometric Required definitions

            #region Photometric Optional definitions

            // Photometric Optional entries: sensor entries (detection area, method, range,
            // detector type) sit here alongside colour and light values, and most of them are
            // Text.
            AddParameter(PhotometricOptionalGroupName, SharedParameter.AmountofAddresses, SpecTypeId.Int.Integer, true, true,
                "Determines the amount of addresses of the product.");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.BUGRating, SpecTypeId.String.Text, true, true,
                "The BUG classification (Backlight, Uplight, and Glare) according to IDA/IESNA evaluates the light output of outdoor lights regarding to glare, light pollution and light trespass. (standard ANSI/IES TM-15-20)");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.ColorControllable, SpecTypeId.Boolean.YesNo, true, true,
                "States whether the color is controllable");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.Colourtemperaturecontrollable, SpecTypeId.Boolean.YesNo, true, true,
                "States if the colour temperature is controllable.");

            // Cutoffangle uses Angle, measured up from nadir as its description states.
            AddParameter(PhotometricOptionalGroupName, SharedParameter.Cutoffangle, SpecTypeId.Angle, true, true,
                "Angle, measured up from nadir, between the vertical axis and the first line of sight at which the light sources and the surfaces of high luminance are not visible. If the beam is not rotation symmetrical the photometric plane needs to specified.");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.Detectionarea, SpecTypeId.Angle, true, true,
                "Defines the detection angle or the detection area for the standard mounting height. For round area: the angular range from 1° to 360° and radius [m]. For rectangular area: L x W [m].");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.Detectionareaadjustable, SpecTypeId.String.Text, true, true,
                "The type of the adjustment of the detection area.");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.DetectionAreaRadialMovement, SpecTypeId.String.Text, true, true,
                "0");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.DetectionAreaTangentialMovement, SpecTypeId.String.Text, true, true,
                "Detection area for walking for the standard mounting height. For round area: the angular range from 1° to 360° and radius [m]. For rectangular area: L x W [m].");

            // Detection method, range adjustment and detector characteristics are all Text
            // describing the sensing device.
            AddParameter(PhotometricOptionalGroupName, SharedParameter.Detectionmethod, SpecTypeId.String.Text, true, true,
                "Applied technology for detection");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.DetectionRangeadjustable, SpecTypeId.String.Text, true, true,
                "The method of adjustment of detection range.");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.DetectorCharacteristics, SpecTypeId.String.Text, true, true,
                "Shape of the detection area.");

            // Emergency luminous flux uses LuminousFlux, so lumen output in emergency mode gets
            // flux units.
            AddParameter(PhotometricOptionalGroupName, SharedParameter.EmergencyLuminousFlux, SpecTypeId.LuminousFlux, true, true,
                "Lumen output in emergency mode.");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.Flicker, SpecTypeId.String.Text, true, true,
                "Impression of unsteadiness of visual sensation induced by a light stimulus whose luminance or spectral distribution fluctuates with time.");


            // Colour tolerance in MacAdam ellipse steps is a plain Number.
            AddParameter(PhotometricOptionalGroupName, SharedParameter.InitialColorToleranceinstepMcAdamellipsesSCDM, SpecTypeId.Number, true, true,
                "Initial Color Tolerance in step McAdam ellipses (SDCM).");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.Measurementmethod, SpecTypeId.String.Text, true, true,
                "The measurement of the presence detection area was done according to standard");

            // Melanopic factor is a unitless Number relative to the D65 illuminant named in its
            // description.
            AddParameter(PhotometricOptionalGroupName, SharedParameter.Melanopicfactor, SpecTypeId.Number, true, true,
                "Melanopic factor of luminous radiation daylight equivalent based on CIE standard illuminant D65. See also CEN/TR 16791:2017.");

            // Photobiological class is stored as a whole number via Int.Integer.
            AddParameter(PhotometricOptionalGroupName, SharedParameter.Photobiologyclass13, SpecTypeId.Int.Integer, true, true,
                "The required measurement methods and the calculation methodology are set in the harmonized standard EN 62471:2009, Photobiological safety of lamps and lamp systems. Sources are classified based on hazard of incoherent optical radiation.");

            AddParameter(PhotometricOptionalGroupName, SharedParameter.PresenceDetectionArea, SpecTypeId.String.Text, true, true,
                "Detection area for minor movement for the standard mounting height. For round area: the angular range from 1° to 360° and radius [m]. For rectangular area: L x W [m]");

            // Chromaticity needs at least two coordinate values, so they are kept together as one
            // Text value.
            AddParameter(PhotometricOptionalGroupName, SharedParameter.Ratedchromaticitycoordinatevalues, SpecTypeId.String.Text, true, true,
                "Chromaticity coordinates ratio of a set of 3 tristimulus values to their sum according ISO 11664-1:2007. 2 values are sufficient to define chromaticity.  CIE colorimetric systems represent these with the symbols x, y, z and x10, y10, z10.");

            // Last definition in the method; a new parameter is added as another AddParameter call
            // inside its group's region.
            AddParameter(PhotometricOptionalGroupName, SharedParameter.Typeofdetector, SpecTypeId.String.Text, true, true,
                "The type of detection possible for sensing device.");

            #endregion  PhotometricOptionalGroupName definitions
        }
    }
}
