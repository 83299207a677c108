/*
 * Adds the TM-32 shared parameter definitions to a Revit family document. AddAllTM32Parameters
 * runs the required step and then the optional step. Each step does its own setup: it asks the
 * enhancer's manager for the main shared parameter file, points the Revit application at the TM-32
 * file, and opens that file. It then fetches definition groups by name and hands each listed
 * parameter to the inherited AddParameterToFamily, together with a properties-palette group id.
 * Because each step repeats its setup, either one can be called on its own, but only the optional
 * step sorts the family's parameters at its end.
 */
using Autodesk.Revit.DB;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    /// <summary>
    /// The attribute marks the class as Windows-only for the .NET platform compatibility analyzer,
    /// so callers that are not known to run on Windows get a build warning. The class adds only the
    /// TM-32 parameter lists; AddParameterToFamily, which places each definition into the family,
    /// is inherited.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class FamilyExtraSharedParameterUploader : FamilySharedParameterUploader
    {
        /// <summary>
        /// The same enhancer whose Manager is given to the base class. It is kept so both steps can
        /// reach Manager.GetMainSharedParametersFile and SharedParameterTM32FileCreator.
        /// </summary>
        readonly SharedParametersEnhancer _sharedParametersManager;

        /// <summary>
        /// The base constructor receives sharedParametersManager.Manager, so passing null fails
        /// with a NullReferenceException before the field is assigned.
        /// </summary>
        public FamilyExtraSharedParameterUploader(SharedParametersEnhancer sharedParametersManager)
            : base(sharedParametersManager.Manager)
        {
            _sharedParametersManager = sharedParametersManager;
        }

        /// <summary>
        /// Returns false as soon as one step reports failure, and true only when both steps report
        /// success. If the required step fails, the optional step is never attempted, and
        /// parameters that were already added stay in the family.
        /// </summary>
        public bool AddAllTM32Parameters(Document familyDoc)
        {
            // The required parameters go in first. The optional step ends with SortParameters, so
            // running it last sorts the parameters from both steps in one pass.
            if (!AddRequiredTM32Parameters(familyDoc))
            {
                return false;
            }

            // This step runs only after the required step returned true. It repeats the file setup
            // itself instead of relying on the state the first step left behind.
            if (!AddOptionalTM32Parameters(familyDoc))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Adds the parameters from the five "- Required" groups of the TM-32 file. The groups are
        /// read in this order: Electrical, General, Mechanical, Mounting and Photometric. It ends
        /// by returning true and does not sort the family's parameters, so a caller that runs only
        /// this step gets them in the order they were added.
        /// </summary>
        public bool AddRequiredTM32Parameters(Document familyDoc)
        {
            // This one value is passed as the instanceBinding argument of every
            // AddParameterToFamily call below, so all parameters in this step are added with the
            // same binding.
            const bool instanceBinding = false;

            // The definition groups are looked up by name in the TM-32 file. The argument true is
            // handed to GetMainSharedParametersFile each time, so this method and the optional one
            // write the files on their own.
            _sharedParametersManager.Manager.GetMainSharedParametersFile(true);
            // The file creator supplies the TM-32 path. It is used only after
            // GetMainSharedParametersFile has run, which keeps the order described in the comment
            // above.
            var fileCreator = _sharedParametersManager.SharedParameterTM32FileCreator;
            // The TM-32 groups are in the TM-32 file written beside the main file.
            familyDoc.Application.SharedParametersFilename = fileCreator.GetPath();
            // The file has to be opened after SharedParametersFilename is set, because
            // OpenSharedParameterFile reads whatever path the application holds at that moment.
            // The path is not set back afterwards, so the application keeps pointing at the TM-32
            // file once this method returns.
            var sharedParametersFile = familyDoc.Application.OpenSharedParameterFile();

            // The group name is a literal string and has to match a group title in the TM-32 file
            // exactly. The same parameterGroup variable is reused for each group that follows.
            var parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "Electrical - Required");
            // groupId is a variable rather than a constant because later calls reuse it. Moving
            // lines or reassigning it earlier changes which palette group those calls receive.
            var groupId = GroupTypeId.ElectricalLighting;
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Dimmable, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.DimmingMethodProtocol, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.DimmingRange, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.LEDModuleReplaceable, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.LightSource, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.RatedInputPower, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.VoltageNominal, groupId, instanceBinding);

            // In the General group most calls pass an explicit GroupTypeId for that parameter,
            // such as Geometry for sizes or IdentityData for names and manufacturer fields.
            parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "General - Required");
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Description, GroupTypeId.IdentityData, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Diameter, GroupTypeId.Geometry, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.DiameterofLuminousArea, GroupTypeId.LightPhotometrics, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Height, GroupTypeId.Geometry, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.HeightofLuminousArea, GroupTypeId.LightPhotometrics, instanceBinding);
            // LastUpdated is the one General parameter that uses groupId. At this point groupId
            // still holds ElectricalLighting from the Electrical group, so this parameter is
            // placed under that group.
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.LastUpdated, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Length, GroupTypeId.Geometry, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.LengthofLuminousArea, GroupTypeId.LightPhotometrics, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Manufacturer, GroupTypeId.IdentityData, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ManufacturerURL, GroupTypeId.IdentityData, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ProductName, GroupTypeId.IdentityData, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Width, GroupTypeId.Geometry, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.WidthofLuminousArea, GroupTypeId.LightPhotometrics, instanceBinding);

            parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "Mechanical - Required");
            // From here to the end of the method groupId is LightPhotometrics. That covers the
            // single Mechanical, Mounting and Photometric parameters.
            groupId = GroupTypeId.LightPhotometrics;
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.NumberofLightoutputs, groupId, instanceBinding);

            parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "Mounting - Required");
            // MountingType gets LightPhotometrics only because groupId was reassigned above and
            // not set again for the Mounting group.
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.MountingType, groupId, instanceBinding);

            parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "Photometric - Required");
            // This is the last required parameter. Moving it above the reassignment of groupId
            // would change its palette group to ElectricalLighting.
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ColorRenderingIndex, groupId, instanceBinding);

            // Every path through this method reaches this line, so AddAllTM32Parameters continues
            // with the optional step whenever this method completes without throwing.
            return true;
        }

        /// <summary>
        /// Adds the parameters from the seven "- Optional" groups of the TM-32 file, with
        /// instanceBinding false as in the required step. It then sorts all family parameters,
        /// including any that were added before this call.
        /// </summary>
        public bool AddOptionalTM32Parameters(Document familyDoc)
        {
            const bool instanceBinding = false;

            // This repeats the setup sequence of the required step: main file first, then the
            // TM-32 path, then opening the file. The two methods can therefore be called in either
            // order or separately.
            _sharedParametersManager.Manager.GetMainSharedParametersFile(true);
            var fileCreator = _sharedParametersManager.SharedParameterTM32FileCreator;
            // The TM-32 groups are in the TM-32 file written beside the main file.
            familyDoc.Application.SharedParametersFilename = fileCreator.GetPath();
            var sharedParametersFile = familyDoc.Application.OpenSharedParameterFile();

            // groupId is set once to General and never reassigned in this method. Every call below
            // that passes groupId instead of an explicit GroupTypeId therefore lands in General.
            var groupId = GroupTypeId.General;
            var parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "Acoustics - Optional");
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.AcousticAbsorptionTable, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.AcousticAbsorptionAverage, groupId, instanceBinding);

            // The Electrical group has the longest list in this method. Every entry uses the
            // shared General groupId, unlike the required electrical parameters, which go to
            // ElectricalLighting.
            parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "Electrical - Optional");
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ControlFeature, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Controlgear, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Controlgearincluded, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Controlgearrequired, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Controlinterface, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.InrushCurrent, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.LEDDriveType, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.LEDSecondaryVoltage, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.LightSourceIncluded, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Nominalcurrent, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Nominalfrequency, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Powerconsumptionofthecontrols, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.PowerFactor, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Productdatasheet, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Radiationpower, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.SocketType, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ThroughWiring, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.VoltagetypeACDCUC, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.WithConnectingCable, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.WithDimmer, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.WithPowerPlug, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.WithSensor, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.WithStarter, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.WithSwitch, groupId, instanceBinding);

            // The Emergency parameters also fall back to the General groupId set at the top of
            // this method.
            parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "Emergency - Optional");
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.BatteryCapacity, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.BatteryType, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.BatteryVoltage, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.EmergencyLightingCapable, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.EmergencyLightingLightSourceType, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.EmergencyLightingType, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.EmergencyUnitIntegrated, groupId, instanceBinding);

            // In General - Optional each parameter is given an explicit GroupTypeId. For example,
            // Depth and Radius go to Geometry and the housing fields go to Materials;
            // ProjectedLife and the QuickShip pair name General directly.
            parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "General - Optional");
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Depth, GroupTypeId.Geometry, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.EPDAvailable, GroupTypeId.IdentityData, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.EPDURL, GroupTypeId.IdentityData, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.HousingColor, GroupTypeId.Materials, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.HousingMaterial, GroupTypeId.Materials, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ProductFamily, GroupTypeId.IdentityData, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ProjectedLife, GroupTypeId.General, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.QuickShip, GroupTypeId.General, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.QuickShipTerms, GroupTypeId.General, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Radius, GroupTypeId.Geometry, instanceBinding);

            // The Maintenance group also uses explicit ids. The access clearances go to Geometry,
            // the battery, burn-in and circuit fields go to ElectricalLighting, and
            // LampSurvivalFactor goes to LightPhotometrics.
            parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "Maintenance - Optional");
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.AccessClearanceBottom, GroupTypeId.Geometry, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.AccessClearanceFront, GroupTypeId.Geometry, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.AccessClearanceLeft, GroupTypeId.Geometry, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.AccessClearanceRight, GroupTypeId.Geometry, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.AccessClearanceTop, GroupTypeId.Geometry, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.BatteryExchangePossible, GroupTypeId.ElectricalLighting, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.BurnInTime, GroupTypeId.ElectricalLighting, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.CircuitNumber, GroupTypeId.ElectricalLighting, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.LampSurvivalFactor, GroupTypeId.LightPhotometrics, instanceBinding);

            // The Mechanical group returns to the shared groupId, so all of its parameters,
            // including the shipping dimensions and Weight, are placed under General.
            parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "Mechanical - Optional");
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.AmbientTemperature, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Coveringofinsulationnotallowed, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.CuttingoutDiameter, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.CuttingoutLength, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.CuttingoutWidth, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.DriveOverRated, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Flexible, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.HalogenFree, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.LuminaireHousingShape3D, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.MinimumClearance, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.OperationTemperature, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.RatedAmbientTemerature, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.RelativeHumidityRange, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.RequiredRecessDepth, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.SealingMaterial, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ShippingHeight, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ShippingLength, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ShippingWeight, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ShippingWidth, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Siliconefree, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.TemperatureonLightAperture, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Thicknessofceilingmaximum, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Thicknessofceilingminimum, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.VehicleRollover, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.WalkOverRated, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Weight, groupId, instanceBinding);

            // The Photometric group also uses General. This differs from ColorRenderingIndex in
            // the required step, which got LightPhotometrics through that method's groupId.
            parameterGroup = ParameterManagerBase.GetParameterGroup(sharedParametersFile, "Photometric - Optional");
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.AmountofAddresses, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.BUGRating, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.ColorControllable, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Colourtemperaturecontrollable, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Cutoffangle, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Detectionarea, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Detectionareaadjustable, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.DetectionAreaRadialMovement, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.DetectionAreaTangentialMovement, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Detectionmethod, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.DetectionRangeadjustable, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.DetectorCharacteristics, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.EmergencyLuminousFlux, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Flicker, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.InitialColorToleranceinstepMcAdamellipsesSCDM, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Measurementmethod, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Melanopicfactor, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Photobiologyclass13, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.PresenceDetectionArea, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Ratedchromaticitycoordinatevalues, groupId, instanceBinding);
            AddParameterToFamily(familyDoc, parameterGroup, SharedParameter.Typeofdetector, groupId, instanceBinding);

            // FamilyManager.SortParameters reorders the family's parameters in ascending name
            // order within each group. It runs after the last AddParameterToFamily, so every
            // parameter added by both steps is covered.
            familyDoc.FamilyManager.SortParameters(ParametersOrder.Ascending);

            // The method returns true once every call above has completed. A failure anywhere
            // surfaces as an exception rather than as a false result.
            return true;
        }
    }
}
