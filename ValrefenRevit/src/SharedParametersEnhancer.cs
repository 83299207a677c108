/*
 * Adds, rebinds and removes shared parameters on the lighting fixtures of a Revit document, taking
 * definitions from a TM32 shared parameter file and a main shared parameter file that a
 * SharedParameterManager supplies. UpdateProjectParameters is the entry point:
 * Manager.RemoveParametersMode and the luminaire ParameterMode setting decide which of the
 * minimal, required and optional lists run, and in remove mode the main file's groups are also
 * unbound. Each list entry passes through UpdateLightingFixtureParameter and UpdateParameter,
 * which first removes the parameter when asked to and then calls UpdateParameterInternal to fetch
 * a definition and bind it. Parameters that have a TM32 equivalent, as found by
 * GetEquivalentParameterAndGroup, are deleted by GUID from the main file and bound under the
 * equivalent's name. Several steps reset Application.SharedParametersFilename, so the
 * application's current shared parameter file changes as a side effect, and disposing deletes the
 * TM32 file.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;
using Valrefen.Core;

namespace Valrefen.Revit;

/// <summary>
/// Windows-only class; CA1031 is suppressed for the whole class because nearly every step catches
/// general exceptions, logs them through the Log extension and carries on, so one failing parameter
/// does not stop the others.
/// </summary>
[SupportedOSPlatform("windows")]
[SuppressMessage("Design", "CA1031:Do not catch general exception types",
    Justification =
        "A condition is to be encapsulated in error handling to prevent SEHException (see: https://learn.microsoft.com/en-us/dotnet/standard/exceptions/best-practices-for-exceptions#do-use-an-empty-catch-block)" +
        "")]
public class SharedParametersEnhancer : ParameterManagerBase, IDisposable
{
    /// <summary>
    /// Holds the manager's SharedParameterFileCreator, checked non-null in the constructor;
    /// RemoveParameter and UpdateParameterInternal reach it through MainParametersCreator to look
    /// up and delete main-file definitions.
    /// </summary>
    private readonly SharedParameterFileCreator _mainParametersManager;
    /// <summary>
    /// Holds the manager's TM32 creator, also checked non-null in the constructor; it serves
    /// definition lookups, and Reset deletes its File when the object is disposed.
    /// </summary>
    private readonly SharedParameterTM32Creator _sharedParameterTM32FileHandler;
    /// <summary>
    /// Set once in the constructor after both of its creators are checked; supplies the two file
    /// paths, the RemoveParametersMode flag, the main file and project-parameter removal.
    /// </summary>
    public readonly SharedParameterManager Manager;
    /// <summary>
    /// Set by Dispose(bool) after the first Reset, so repeated Dispose calls delete the TM32 file
    /// at most once.
    /// </summary>
    private bool disposedValue;

    /// <summary>
    /// Same instance as manager.SharedParameterFileCreator held when the constructor ran.
    /// </summary>
    public SharedParameterFileCreator MainParametersCreator => _mainParametersManager;

    public SharedParameterTM32Creator SharedParameterTM32FileCreator => _sharedParameterTM32FileHandler;

    /// <summary>
    /// The document goes to ParameterManagerBase, which exposes it as Document; the checks run in
    /// order manager, main creator, TM32 creator, and each failure is logged before the throw so
    /// the cause appears in the log.
    /// </summary>
    public SharedParametersEnhancer(Document document, SharedParameterManager manager) : base(document)
    {
        if (manager == null)
        {
            "SharedParametersEnhancer constructor: manager is null".Log();
            // A null manager is reported as ArgumentNullException, whereas the two checks below
            // use ArgumentException because the faulty value is a member of manager, not the
            // argument itself.
            throw new ArgumentNullException(nameof(manager), "SharedParameterManager cannot be null");
        }

        if (manager.SharedParameterFileCreator == null)
        {
            "SharedParametersEnhancer constructor: manager.SharedParameterFileCreator is null".Log();
            // The parameter name is still manager, since the caller passed manager and cannot pass
            // the creator separately.
            throw new ArgumentException("SharedParameterFileCreator cannot be null", nameof(manager));
        }

        if (manager.SharedParameterTM32FileCreator == null)
        {
            "SharedParametersEnhancer constructor: manager.SharedParameterTM32FileCreator is null".Log();
            throw new ArgumentException("SharedParameterTM32FileCreator cannot be null", nameof(manager));
        }

        // The fields keep these references; assigning new creators to the manager's properties
        // later does not change what this instance uses.
        _mainParametersManager = manager.SharedParameterFileCreator;
        _sharedParameterTM32FileHandler = manager.SharedParameterTM32FileCreator;
        // Assigned last, so Manager is only set once all three checks have passed.
        Manager = manager;
    }

    /// <summary>
    /// Common ELUM parameters exist with another name in the TM32 standard.
    /// </summary>
    [SuppressMessage(
        "Design", "CA1031:Do not catch general exception types",
        Justification = "Only return false")]
    public Tuple<SharedParameter, string> GetEquivalentParameterAndGroup(Document doc, SharedParameter originalParameter)
    {
        // A default value is refused with ArgumentNullException; UpdateParameterInternal catches
        // that, leaves the equivalent null and falls back to looking the parameter up under its
        // own group.
        if (originalParameter == default)
        {
            throw new ArgumentNullException(nameof(originalParameter), "originalParameter is Nothing");
        }

        // Example: LuminaireInputWatts yields (RatedInputPower, "Electrical - Required"), so
        // UpdateParameterInternal deletes LuminaireInputWatts's GUID from the main file and binds
        // RatedInputPower from that TM32 group instead.
        if (originalParameter == SharedParameter.LuminaireInputWatts)
        {
            // Item1 is the TM32 parameter and Item2 the group name under which it is searched in
            // the TM32 file and opened as a DefinitionGroup for binding.
            return new Tuple<SharedParameter, string>(
                SharedParameter.RatedInputPower,
                "Electrical - Required");
        }

        // The three luminous box dimensions map onto the TM32 luminous area parameters, all in
        // "General - Required", the same group UpdateMinimalParameters and
        // UpdateProjectRequiredParameters pass for those targets.
        if (originalParameter == SharedParameter.LuminaireLuminousBoxLength)
        {
            return new Tuple<SharedParameter, string>(
                SharedParameter.LengthofLuminousArea,
                "General - Required");
        }

        if (originalParameter == SharedParameter.LuminaireLuminousBoxWidth)
        {
            return new Tuple<SharedParameter, string>(
                SharedParameter.WidthofLuminousArea,
                "General - Required");
        }

        if (originalParameter == SharedParameter.LuminaireLuminousBoxHeight)
        {
            return new Tuple<SharedParameter, string>(
                SharedParameter.HeightofLuminousArea,
                "General - Required");
        }

        // Null means no equivalent; UpdateParameterInternal then looks the parameter up under the
        // group name it was given.
        return null;
    }

    /// <summary>
    /// Update project parameters (update + remove obsolete).
    /// </summary>
    [SuppressMessage(
        "Design", "CA1031:Do not catch general exception types",
        Justification = "Make sure all required parameters are added")]
    public void UpdateProjectParameters()
    {
        // Logs and returns instead of throwing, in line with the rest of the class.
        if (Manager == null)
        {
            "SharedParametersEnhancer.UpdateProjectParameters: Manager is null".Log();
            return;
        }

        // The outer catch covers what the per-step blocks do not, such as reading
        // RemoveParametersMode or the settings chain.
        try
        {
            // In remove mode the minimal, required and optional lists all run whatever
            // ParameterMode is, so each parameter they name goes through UpdateParameter's removal
            // branch, and the main-file groups are unbound afterwards.
            if (Manager.RemoveParametersMode)
            {
                // Each step has its own try, so an exception in one list is logged and the later
                // lists still run.
                try { UpdateMinimalParameters(); } catch (Exception ex) { ex.Log("SharedParametersEnhancer.UpdateProjectParameters: Exception updating minimal parameters in remove mode"); }
                Manager.RemoveParametersMode = true;
                try { UpdateProjectRequiredParameters(); } catch (Exception ex) { ex.Log("SharedParametersEnhancer.UpdateProjectParameters: Exception updating required parameters in remove mode"); }
                try { UpdateProjectOptionalParameters(); } catch (Exception ex) { ex.Log("SharedParametersEnhancer.UpdateProjectParameters: Exception updating optional parameters in remove mode"); }
                // Main-file groups are unbound last, after the per-parameter removals from both
                // files.
                try { RemoveMainFileParameters(); } catch (Exception ex) { ex.Log("SharedParametersEnhancer.UpdateProjectParameters: Exception removing main file parameters in remove mode"); }
            }
            else
            {
                // Outside remove mode the minimal set always runs first, so the four TM32
                // parameters that stand in for the ELUM inputs are bound even when the settings
                // are missing or ParameterMode is neither value tested below.
                try { UpdateMinimalParameters(); } catch (Exception ex) { ex.Log("SharedParametersEnhancer.UpdateProjectParameters: Exception updating minimal parameters"); }
                Manager.RemoveParametersMode = false;
                // Missing settings at any level of the chain only log; the project then keeps just
                // the minimal set.
                if (ApplicationData.Settings?.Calculation?.Luminaires == null)
                {
                    "SharedParametersEnhancer.UpdateProjectParameters: ApplicationData.Settings.Calculation.Luminaires is null, skipping parameter mode check".Log();
                }
                else if (ApplicationData.Settings.Calculation.Luminaires.ParameterMode == LuminaireParameterMode.Required)
                {
                    // Required mode adds the required list; RatedInputPower and the three luminous
                    // area parameters appear there too and so pass through UpdateParameter a
                    // second time with the same group names.
                    try { UpdateProjectRequiredParameters(); } catch (Exception ex) { ex.Log("SharedParametersEnhancer.UpdateProjectParameters: Exception updating required parameters"); }
                }
                else if (ApplicationData.Settings.Calculation.Luminaires.ParameterMode == LuminaireParameterMode.RequiredAndOptional)
                {
                    // RequiredAndOptional runs the required list before the optional one, each in
                    // its own try.
                    try { UpdateProjectRequiredParameters(); } catch (Exception ex) { ex.Log("SharedParametersEnhancer.UpdateProjectParameters: Exception updating required parameters (with optional)"); }
                    try { UpdateProjectOptionalParameters(); } catch (Exception ex) { ex.Log("SharedParametersEnhancer.UpdateProjectParameters: Exception updating optional parameters"); }
                }
            }
        }
        catch (Exception ex)
        {
            // Reached only for exceptions outside the inner try blocks.
            ex.Log("SharedParametersEnhancer.UpdateProjectParameters: Unexpected exception");
        }
    }

    /// <summary>
    /// Unbinds the main file's parameters that SharedParameterInitializer binds to views, luminaires
    /// and calculation boundaries; the lists above name only the TM32 parameters.
    /// </summary>
    private void RemoveMainFileParameters()
    {
        // A missing main file or a null Groups collection ends the method before any transaction
        // is started.
        var groups = Manager.GetMainSharedParametersFile()?.Groups;
        if (groups == null) return;
        // The four groups that SharedParameterInitializer binds from the main file: view,
        // luminaire instance, luminaire type and calculation boundary element.
        var names = new[] { SharedParameterMainFileCreator.ViewGroupName, SharedParameterMainFileCreator.LuminaireInstanceGroupName, SharedParameterMainFileCreator.LuminaireTypeGroupName, SharedParameterMainFileCreator.CalculationBoundaryElementGroupName };
        // One InvokeTransaction call named "Remove parameters" wraps every removal below instead
        // of one transaction per definition.
        RevitTransactionWrapper.InvokeTransaction(Document, () =>
        {
            // Groups are fetched by name and absent ones dropped by the Where; every definition in
            // each remaining group is handed to Manager.RemoveProjectParameter.
            foreach (var group in names.Select(groups.get_Item).Where(g => g != null))
                foreach (Definition definition in group.Definitions) Manager.RemoveProjectParameter(definition);
        }, "Remove parameters");
    }

    /// <summary>
    /// Required TM32 parameters, all as type bindings on lighting fixtures; the string names the
    /// group searched in the TM32 file, and the ForgeTypeId is the Revit parameter group the
    /// binding is placed in.
    /// </summary>
    protected internal void UpdateProjectRequiredParameters()
    {
        // False means a type binding; no entry in this method changes it.
        bool instanceBinding = false;
        ForgeTypeId forgeTypeID;
        string parameterGroupname = "Electrical - Required";
        // All electrical entries below share ElectricalLighting until the next reassignment.
        forgeTypeID = GroupTypeId.ElectricalLighting;
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Dimmable,
            forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.DimmingRange,
            forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.LEDModuleReplaceable,
            forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.LightSource,
            forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.RatedInputPower,
            forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.VoltageNominal,
            forgeTypeID);
        // The general group passes a ForgeTypeId per entry: identity data, geometry or light
        // photometrics.
        parameterGroupname = "General - Required";
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Description,
            GroupTypeId.IdentityData);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Diameter,
            GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.DiameterofLuminousArea,
            GroupTypeId.LightPhotometrics);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Height, GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.HeightofLuminousArea, GroupTypeId.LightPhotometrics);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.LastUpdated, GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Length, GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.LengthofLuminousArea, GroupTypeId.LightPhotometrics);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Manufacturer, GroupTypeId.IdentityData);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ManufacturerURL, GroupTypeId.IdentityData);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ProductName, GroupTypeId.IdentityData);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Width, GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.WidthofLuminousArea, GroupTypeId.LightPhotometrics);
        parameterGroupname = "Mechanical - Required";
        // From here forgeTypeID stays LightPhotometrics for the mechanical, mounting and
        // photometric entries alike.
        forgeTypeID = GroupTypeId.LightPhotometrics;
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding,
            SharedParameter.NumberofLightoutputs, forgeTypeID);
        parameterGroupname = "Mounting - Required";
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.MountingType,
            forgeTypeID);
        parameterGroupname = "Photometric - Required";
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ColorRenderingIndex,
            forgeTypeID);
    }

    /// <summary>
    /// The TM32 parameters that stand for the ones ElumTools reads from every luminaire type (input
    /// watts and the luminous area), whatever the luminaire ParameterMode.
    /// </summary>
    protected internal void UpdateMinimalParameters()
    {
        // Same group names and ForgeTypeIds as the matching entries in
        // UpdateProjectRequiredParameters, so a second pass through those entries binds them the
        // same way.
        bool instanceBinding = false;
        UpdateLightingFixtureParameter("Electrical - Required", instanceBinding, SharedParameter.RatedInputPower, GroupTypeId.ElectricalLighting);
        UpdateLightingFixtureParameter("General - Required", instanceBinding, SharedParameter.LengthofLuminousArea, GroupTypeId.LightPhotometrics);
        UpdateLightingFixtureParameter("General - Required", instanceBinding, SharedParameter.WidthofLuminousArea, GroupTypeId.LightPhotometrics);
        UpdateLightingFixtureParameter("General - Required", instanceBinding, SharedParameter.HeightofLuminousArea, GroupTypeId.LightPhotometrics);
    }

    /// <summary>
    /// Optional TM32 parameters as type bindings; forgeTypeID is General and is never reassigned,
    /// so every entry that passes it (acoustics, electrical, emergency, mechanical and photometric)
    /// lands in the General group.
    /// </summary>
    protected internal void UpdateProjectOptionalParameters()
    {
        ForgeTypeId forgeTypeID = GroupTypeId.General;
        string parameterGroupname;
        bool instanceBinding = false;
        parameterGroupname = "Acoustics - Optional";
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.AcousticAbsorptionTable, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.AcousticAbsorptionAverage, forgeTypeID);
        parameterGroupname = "Electrical - Optional";
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Controlgear, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Controlgearincluded, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Controlgearrequired, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Controlinterface, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.InrushCurrent, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.LEDDriveType, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.LEDSecondaryVoltage, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.LightSourceIncluded, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Nominalcurrent, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Nominalfrequency, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Powerconsumptionofthecontrols, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.PowerFactor, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Productdatasheet, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Radiationpower, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.SocketType, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ThroughWiring, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.VoltagetypeACDCUC, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.WithConnectingCable, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.WithDimmer, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.WithPowerPlug, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.WithSensor, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.WithStarter, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.WithSwitch, forgeTypeID);
        // Emergency entries use the shared forgeTypeID, which is still General.
        parameterGroupname = "Emergency - Optional";
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.BatteryCapacity, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.BatteryType, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.BatteryVoltage, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.EmergencyLightingCapable, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.EmergencyLightingLightSourceType, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.EmergencyLightingType, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.EmergencyUnitIntegrated, forgeTypeID);
        // General and maintenance entries pass their ForgeTypeId directly instead of the shared
        // variable.
        parameterGroupname = "General - Optional";
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Depth, GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.EPDAvailable, GroupTypeId.IdentityData);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.EPDURL, GroupTypeId.IdentityData);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.HousingColor, GroupTypeId.Materials);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.HousingMaterial, GroupTypeId.Materials);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ProductFamily, GroupTypeId.IdentityData);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ProjectedLife, GroupTypeId.General);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.QuickShip, GroupTypeId.General);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.QuickShipTerms, GroupTypeId.General);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Radius, GroupTypeId.Geometry);
        // Maintenance entries mix geometry, electrical lighting and light photometrics per
        // parameter.
        parameterGroupname = "Maintenance - Optional";
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.AccessClearanceBottom, GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.AccessClearanceFront, GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.AccessClearanceLeft, GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.AccessClearanceRight, GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.AccessClearanceTop, GroupTypeId.Geometry);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.BatteryExchangePossible, GroupTypeId.ElectricalLighting);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.BurnInTime, GroupTypeId.ElectricalLighting);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.CircuitNumber, GroupTypeId.ElectricalLighting);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.LampSurvivalFactor, GroupTypeId.LightPhotometrics);
        // Back to the shared forgeTypeID, so all mechanical entries use General.
        parameterGroupname = "Mechanical - Optional";
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.AmbientTemperature, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Coveringofinsulationnotallowed, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.CuttingoutDiameter, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.CuttingoutLength, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.CuttingoutWidth, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.DriveOverRated, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Flexible, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.HalogenFree, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.LuminaireHousingShape3D, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.MinimumClearance, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.OperationTemperature, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.RatedAmbientTemerature, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.RelativeHumidityRange, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.RequiredRecessDepth, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.SealingMaterial, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ShippingHeight, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ShippingLength, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ShippingWeight, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ShippingWidth, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Siliconefree, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.TemperatureonLightAperture, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Thicknessofceilingmaximum, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Thicknessofceilingminimum, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.VehicleRollover, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.WalkOverRated, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Weight, forgeTypeID);
        // Photometric optional entries also use General, unlike the required photometric entry,
        // which uses LightPhotometrics.
        parameterGroupname = "Photometric - Optional";
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.AmountofAddresses, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.BUGRating, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.ColorControllable, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Colourtemperaturecontrollable, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Cutoffangle, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Detectionarea, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Detectionareaadjustable, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.DetectionAreaRadialMovement, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.DetectionAreaTangentialMovement, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Detectionmethod, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.DetectionRangeadjustable, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.DetectorCharacteristics, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.EmergencyLuminousFlux, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Flicker, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.InitialColorToleranceinstepMcAdamellipsesSCDM, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Measurementmethod, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Melanopicfactor, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Photobiologyclass13, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.PresenceDetectionArea, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Ratedchromaticitycoordinatevalues, forgeTypeID);
        UpdateLightingFixtureParameter(parameterGroupname, instanceBinding, SharedParameter.Typeofdetector, forgeTypeID);
    }

    /// <summary>
    /// Every list in this class goes through here, which limits the binding to the lighting
    /// fixtures category.
    /// </summary>
    protected void UpdateLightingFixtureParameter(
        string group,
        bool instanceBinding,
        SharedParameter parameter,
        ForgeTypeId parameterGroup)
    {
        // The collection expression builds a one-element BuiltInCategory array for
        // UpdateParameter's params argument.
        UpdateParameter(group, instanceBinding, parameter, parameterGroup, [BuiltInCategory.OST_LightingFixtures]);
    }

    /// <summary>
    /// Removes first when asked, then always attempts the fetch-and-bind step; a missing Manager or
    /// Document ends the call after a log line.
    /// </summary>
    protected void UpdateParameter(
        string groupame,
        bool instanceBinding,
        SharedParameter parameter,
        ForgeTypeId parameterGroup,
        params BuiltInCategory[] categories)
    {
        if (Manager == null)
        {
            $"SharedParametersEnhancer.UpdateParameter: Manager is null for parameter '{parameter}'".Log();
            return;
        }

        if (Document == null)
        {
            $"SharedParametersEnhancer.UpdateParameter: Document is null for parameter '{parameter}'".Log();
            return;
        }

        try
        {
            // The removal branch runs in remove mode or for a parameter whose IsObsolete() is
            // true; RemoveParameter is wrapped in an InvokeTransaction call named "Remove
            // parameter".
            if (Manager.RemoveParametersMode || parameter.IsObsolete())
            {
                try
                {
                    RevitTransactionWrapper.InvokeTransaction(
                        Document,
                        () => RemoveParameter(groupame, instanceBinding, parameter, parameterGroup, categories),
                        "Remove parameter");
                }
                catch (Exception ex)
                {
                    // A failed removal is logged and does not prevent the update step below.
                    ex.Log($"SharedParametersEnhancer.UpdateParameter: Exception removing parameter '{parameter}', group '{groupame}'");
                }
            }

            // UpdateParameterInternal runs whether the removal branch ran, was skipped or threw.
            try
            {
                UpdateParameterInternal(groupame, instanceBinding, parameter, parameterGroup, categories);
            }
            catch (Exception ex)
            {
                ex.Log($"SharedParametersEnhancer.UpdateParameter: Exception updating parameter internal for '{parameter}', group '{groupame}'");
            }
        }
        catch (Exception ex)
        {
            ex.Log($"SharedParametersEnhancer.UpdateParameter: Unexpected exception for parameter '{parameter}', group '{groupame}'");
        }
    }

    /// <summary>
    /// Two independent passes, TM32 file first and main file second; each resolves the parameter's
    /// name with that file's creator, finds the definition under groupname, opens the file as the
    /// application's shared parameter file, deletes the definition by GUID and unbinds it from the
    /// project.
    /// </summary>
    private void RemoveParameter(
        string groupname,
        bool instanceBinding,
        SharedParameter parameter,
        ForgeTypeId parameterGroup,
        BuiltInCategory[] categories)
    {
        // An empty group name cannot be looked up in either file, so neither pass runs.
        if (string.IsNullOrEmpty(groupname))
        {
            $"SharedParametersEnhancer.RemoveParameter: groupname is null or empty for parameter '{parameter}'".Log();
            return;
        }

        if (Manager == null)
        {
            $"SharedParametersEnhancer.RemoveParameter: Manager is null for parameter '{parameter}'".Log();
            return;
        }

        if (Document?.Application == null)
        {
            $"SharedParametersEnhancer.RemoveParameter: Document.Application is null for parameter '{parameter}'".Log();
            return;
        }

        try
        {
            // Checks both the manager's creator and the copy taken in the constructor, which the
            // constructor set to the same reference.
            if (Manager.SharedParameterTM32FileCreator != null && SharedParameterTM32FileCreator != null)
            {
                // An empty name means this creator has no name for the parameter; the pass is
                // skipped without a log line.
                var sourceName = Manager.SharedParameterTM32FileCreator.GetName(parameter);
                if (!string.IsNullOrEmpty(sourceName))
                {
                    var parameterDef = SharedParameterTM32FileCreator.GetParameterByGroupAndName(groupname, sourceName);
                    // A parameter the TM32 file does not hold under this group is also skipped
                    // silently.
                    if (parameterDef != null)
                    {
                        if (!string.IsNullOrEmpty(Manager.TM32SharedParameterPath))
                        {
                            // Changes the application's current shared parameter file; it stays on
                            // the TM32 path unless the main pass below reaches its own assignment.
                            Document.Application.SharedParametersFilename = Manager.TM32SharedParameterPath;
                            var defFile = Document.Application.OpenSharedParameterFile();
                            if (defFile != null)
                            {
                                // The group is taken from the file opened on disk because
                                // Manager.RemoveProjectParameter takes a DefinitionGroup, while
                                // the delete by GUID goes through the creator.
                                var definitionGroup = defFile.Groups.get_Item(groupname);
                                if (definitionGroup != null)
                                {
                                    // The creator's definition is deleted before the project
                                    // binding is removed with the group fetched above.
                                    SharedParameterTM32FileCreator.DeleteParameterByGuid(parameterDef.Guid);
                                    Manager.RemoveProjectParameter(parameter, definitionGroup);
                                }
                                else
                                {
                                    $"SharedParametersEnhancer.RemoveParameter: Group '{groupname}' not found in TM32 file for parameter '{parameter}'".Log();
                                }
                            }
                            else
                            {
                                $"SharedParametersEnhancer.RemoveParameter: OpenSharedParameterFile returned null for TM32 path, parameter '{parameter}'".Log();
                            }
                        }
                        else
                        {
                            $"SharedParametersEnhancer.RemoveParameter: TM32SharedParameterPath is null or empty for parameter '{parameter}'".Log();
                        }
                    }
                }
            }
        }
        catch (Exception ex)
        {
            // Logged and contained here so the main-file pass still runs.
            ex.Log($"SharedParametersEnhancer.RemoveParameter: Exception removing parameter '{parameter}' from TM32 file, group '{groupname}'");
        }

        // Mirrors the TM32 pass against the main file, with the same silent skips for an unknown
        // name or definition.
        try
        {
            if (MainParametersCreator != null)
            {
                var sourceName = MainParametersCreator.GetName(parameter);
                if (!string.IsNullOrEmpty(sourceName))
                {
                    var parameterDef = MainParametersCreator.GetParameterByGroupAndName(groupname, sourceName);
                    if (parameterDef != null)
                    {
                        if (!string.IsNullOrEmpty(Manager.MainSharedParameterPath))
                        {
                            // When this line runs, the application's shared parameter file is left
                            // on the main path; UpdateParameterInternal sets it back to the TM32
                            // path before binding.
                            Document.Application.SharedParametersFilename = Manager.MainSharedParameterPath;
                            var defFile = Document.Application.OpenSharedParameterFile();
                            if (defFile != null)
                            {
                                var definitionGroup = defFile.Groups.get_Item(groupname);
                                if (definitionGroup != null)
                                {
                                    MainParametersCreator.DeleteParameterByGuid(parameterDef.Guid);
                                    Manager.RemoveProjectParameter(parameter, definitionGroup);
                                }
                                else
                                {
                                    $"SharedParametersEnhancer.RemoveParameter: Group '{groupname}' not found in Main file for parameter '{parameter}'".Log();
                                }
                            }
                            else
                            {
                                $"SharedParametersEnhancer.RemoveParameter: OpenSharedParameterFile returned null for Main path, parameter '{parameter}'".Log();
                            }
                        }
                        else
                        {
                            $"SharedParametersEnhancer.RemoveParameter: MainSharedParameterPath is null or empty for parameter '{parameter}'".Log();
                        }
                    }
                }
            }
        }
        catch (Exception ex)
        {
            // Exceptions from the main pass are logged and not rethrown.
            ex.Log($"SharedParametersEnhancer.RemoveParameter: Exception removing parameter '{parameter}' from Main file, group '{groupname}'");
        }
    }

    /// <summary>
    /// A parameter with a TM32 equivalent is moved there: its GUID is removed from the main file,
    /// and the equivalent's definition is fetched from the TM32 creator under the equivalent's
    /// group. All other parameters are looked up in the TM32 file under groupName. The fetched
    /// definition is then bound to the project from the TM32 file.
    /// </summary>
    private void UpdateParameterInternal(
        string groupName,
        bool instanceBinding,
        SharedParameter parameter,
        ForgeTypeId parameterGroup,
        params BuiltInCategory[] categories)
    {
        // Without a group name neither lookup can run, so nothing is bound.
        if (string.IsNullOrEmpty(groupName))
        {
            $"SharedParametersEnhancer.UpdateParameterInternal: groupName is null or empty for parameter '{parameter}'".Log();
            return;
        }

        if (Document == null)
        {
            $"SharedParametersEnhancer.UpdateParameterInternal: Document is null for parameter '{parameter}'".Log();
            return;
        }

        try
        {
            // Stays null when every lookup fails, and a null definition skips the binding step at
            // the end.
            ElumToolsSharedParameter parameterDefinition = null;
            Tuple<SharedParameter, string> parameterDefinitionTM = null;
            try
            {
                // An exception here leaves parameterDefinitionTM null, so control falls to the
                // else branch and looks the parameter up under groupName.
                parameterDefinitionTM = GetEquivalentParameterAndGroup(Document, parameter);
            }
            catch (Exception ex)
            {
                ex.Log($"SharedParametersEnhancer.UpdateParameterInternal: Exception getting equivalent TM parameter for '{parameter}'");
            }

            if (parameterDefinitionTM != null)
            {
                try
                {
                    // The GUID of the original parameter, not of its equivalent, is deleted from
                    // the main file, so the replaced ELUM definition does not remain there.
                    Guid guid = SharedParameterGuids.Guid(parameter);
                    if (MainParametersCreator != null)
                    {
                        MainParametersCreator.DeleteParameterByGuid(guid);
                    }
                    else
                    {
                        $"SharedParametersEnhancer.UpdateParameterInternal: MainParametersCreator is null for parameter '{parameter}', cannot delete by GUID".Log();
                    }

                    if (SharedParameterTM32FileCreator != null)
                    {
                        // The definition is fetched from the TM32 creator using the equivalent's
                        // group (Item2) and parameter (Item1).
                        var elumDef = GetParameterDefinition(SharedParameterTM32FileCreator, parameterDefinitionTM.Item2, parameterDefinitionTM.Item1);
                        if (elumDef != null)
                        {
                            parameterDefinition = elumDef;
                            // DataCategory is replaced only when categories are given; an empty or
                            // null array keeps what the definition already had.
                            if (categories != null && categories.Length > 0)
                            {
                                parameterDefinition.DataCategory = categories;
                            }
                        }
                        else
                        {
                            $"SharedParametersEnhancer.UpdateParameterInternal: GetParameterDefinition returned null for equivalent TM parameter '{parameterDefinitionTM.Item1}', group '{parameterDefinitionTM.Item2}'".Log();
                        }
                    }
                    else
                    {
                        $"SharedParametersEnhancer.UpdateParameterInternal: SharedParameterTM32FileCreator is null for parameter '{parameter}'".Log();
                    }
                }
                catch (Exception ex)
                {
                    ex.Log($"SharedParametersEnhancer.UpdateParameterInternal: Exception swapping parameter '{parameter}' with TM32 equivalent");
                }
            }
            else
            {
                try
                {
                    if (SharedParameterTM32FileCreator != null)
                    {
                        // Unlike the equivalent branch, DataCategory is not set on the definition
                        // here; the categories still reach BindParameter below.
                        parameterDefinition = GetParameterDefinition(SharedParameterTM32FileCreator, groupName, parameter);
                        if (parameterDefinition == null)
                        {
                            $"SharedParametersEnhancer.UpdateParameterInternal: GetParameterDefinition returned null for parameter '{parameter}', group '{groupName}'".Log();
                        }
                    }
                    else
                    {
                        $"SharedParametersEnhancer.UpdateParameterInternal: SharedParameterTM32FileCreator is null for parameter '{parameter}'".Log();
                    }
                }
                catch (Exception ex)
                {
                    ex.Log($"SharedParametersEnhancer.UpdateParameterInternal: Exception getting definition for parameter '{parameter}', group '{groupName}'");
                }
            }

            // Binds the fetched definition to the project with the binding kind, properties group
            // and categories asked for; the binding skips remove mode and obsolete parameters.
            if (parameterDefinition != null)
            {
                // Points the application at the TM32 file before opening it, since RemoveParameter
                // may have left the main file selected.
                Document.Application.SharedParametersFilename = Manager.TM32SharedParameterPath;
                // The group is the equivalent's when one exists, otherwise groupName; example:
                // LuminaireLuminousBoxLength opens "General - Required" and is bound as
                // LengthofLuminousArea. A null file gives a null definitionGroup.
                var definitionGroup = Document.Application.OpenSharedParameterFile()?.Groups.get_Item(parameterDefinitionTM?.Item2 ?? groupName);
                // A new SharedParameterInitializer is made per call, with the same document and
                // manager.
                new SharedParameterInitializer(Document, Manager).BindParameter(definitionGroup, instanceBinding, parameterDefinitionTM?.Item1 ?? parameter, parameterGroup, categories);
            }
        }
        catch (Exception ex)
        {
            // Catches anything outside the inner try blocks, including failures while opening the
            // file or binding.
            ex.Log($"SharedParametersEnhancer.UpdateParameterInternal: Unexpected exception for parameter '{parameter}', group '{groupName}'");
        }
    }

    /// <summary>
    /// The first call runs Reset(true), which deletes the TM32 shared parameter file; disposedValue
    /// is then set so later calls do nothing.
    /// </summary>
    protected virtual void Dispose(bool disposing)
    {
        if (!disposedValue)
        {
            Reset(true);
        }

        disposedValue = true;
    }

    /// <summary>
    /// With deleteFile false nothing happens; the only caller passes true.
    /// </summary>
    private void Reset(bool deleteFile)
    {
        if (deleteFile == true)
        {
            try
            {
                // DeleteSharedParametersFile comes from ParameterManagerBase; a missing handler or
                // File is logged and nothing is deleted.
                if (_sharedParameterTM32FileHandler?.File != null)
                {
                    DeleteSharedParametersFile(_sharedParameterTM32FileHandler.File);
                }
                else
                {
                    "SharedParametersEnhancer.Reset: _sharedParameterTM32FileHandler.File is null, cannot delete".Log();
                }
            }
            catch (Exception ex)
            {
                ex.Log("SharedParametersEnhancer.Reset: Exception deleting TM32 shared parameters file");
            }
        }
    }

    /// <summary>
    /// Runs only if Dispose() was not called, because Dispose() suppresses finalization.
    /// </summary>
    ~SharedParametersEnhancer()
    {
        Dispose(false);
    }

    public void Dispose()
    {
        // Deletes the file before finalization is suppressed below.
        Dispose(true);
        GC.SuppressFinalize(this);
    }
}
