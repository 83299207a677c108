/*
 * Holds the viewer's serializable configuration: license, icon, help topic providers, display
 * units, database file locations and permission flags. Initialize runs from the constructor and
 * again before deserialization, so both paths start from the same paths and flags before stored
 * values overwrite them.
 */
namespace Valrefen.Helios;

using System;
using System.Drawing;
using System.Runtime.Serialization;

using Valrefen.Licensing;
using Valrefen.Core;
using Valrefen.UI;

/// <summary>
/// The empty contract namespace keeps the serialized elements free of any XML namespace.
/// </summary>
[DataContract(Namespace = "")] public class HeliosViewerSettings
{
    #region License Settings

    [DataMember] public License License { get; set; }

    #endregion

    #region Icon

    [DataMember] public Bitmap Icon { get; set; }

    #endregion

    #region Help Provider

    [DataMember] public ValrefenHelpTopicProvider ParentFormHelpTopicProvider { get; set; }

    [DataMember] public ValrefenHelpTopicProvider CalculationViewerHelpTopicProvider { get; set; }

    [DataMember] public ValrefenHelpTopicProvider CalculationSettingsHelpTopicProvider { get; set; }

    [DataMember] public ValrefenHelpTopicProvider CalculationSummaryHelpTopicProvider { get; set; }

    [DataMember] public ValrefenHelpTopicProvider DaylightParametersHelpTopicProvider { get; set; }

    [DataMember] public ValrefenHelpTopicProvider WeatherStationHelpTopicProvider { get; set; }

    [DataMember] public ValrefenHelpTopicProvider WeatherSiteHelpTopicProvider { get; set; }

    [DataMember] public ValrefenHelpTopicProvider RaytraceViewerHelpTopicProvider { get; set; }

    [DataMember] public ValrefenHelpTopicProvider RaytraceSettingsHelpTopicProvider { get; set; }

    [DataMember] public ValrefenHelpTopicProvider ContourSettingsHelpTopicProvider { get; set; }

    #endregion

    #region Display Settings

    /// <summary>
    /// Unit defaults come from property initializers, which run with the constructor; Initialize
    /// does not set them.
    /// </summary>
    [DataMember] public Units IlluminanceDisplayUnits { get; set; } = Units.Footcandles;

    [DataMember] public Units LengthDisplayUnits { get; set; } = Units.Feet;

    [DataMember] public Units PowerDensityDisplayUnits { get; set; } = Units.WattsPerSquareFoot;
    #endregion

    #region Database File Path Settings

    [DataMember] public string SiteDatabaseFilePath { get; set; }

    [DataMember] public string WeatherDatabaseFilePath { get; set; }

    [DataMember] public string AnnualDaylightResultsSettingsLibraryFilePath { get; set; }

    #endregion

    #region Allowed Settings

    [DataMember] public bool EnableDaylightAllowed { get; set; }

    [DataMember] public bool EnableDaylightElectricLightAllowed { get; set; }


    [DataMember] public bool EnableAnnualDaylightAllowed { get; set; }

    #endregion

    #region Constructor

    public HeliosViewerSettings()
    {


        Initialize();
    }
    #endregion

    /// <summary>
    /// Sets only the three file paths and the three permission flags. It runs before deserialized
    /// members are assigned, so any member present in the data replaces the value set here.
    /// </summary>
    private void Initialize()
    {
        this.SiteDatabaseFilePath = @"C:\ProgramData\Northwind Photometrics\Shared\Daylighting\SitesDatabase.db";

        this.WeatherDatabaseFilePath = @"C:\ProgramData\Northwind Photometrics\Shared\Daylighting\WeatherDatabase_20130416.db";

        this.AnnualDaylightResultsSettingsLibraryFilePath = @"C:\ProgramData\Northwind Photometrics\Shared\Daylighting\AnnualDaylightResultsSettingsLibrary.settings";

        // Of the three flags only this one starts off; the other two start on.
        this.EnableDaylightAllowed = false;

        this.EnableDaylightElectricLightAllowed = true;

        this.EnableAnnualDaylightAllowed = true;
    }
    #region Overrides
    /// <summary>
    /// Returns an empty string rather than the type name, so anywhere this object is shown as text
    /// displays nothing.
    /// </summary>
    public override string ToString()
    {
        return String.Empty;
    }
    #endregion

    #region OnDeserialization Methods

    /// <summary>
    /// The data contract serializer creates the object without running its constructor, so this
    /// callback supplies the defaults the constructor would have set.
    /// </summary>
    [OnDeserializing] private void OnDeserializingMethod(StreamingContext context)
    {
        Initialize();
    }

    /// <summary>
    /// Empty, so no extra step runs after loading.
    /// </summary>
    [OnDeserialized]
    private void OnDeserializedMethod(StreamingContext context)
    {
    }
    #endregion
}
