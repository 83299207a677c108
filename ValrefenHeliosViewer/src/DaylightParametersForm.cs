/*
 * Lets the user view and edit the site, date, time and sky settings held by a DaylightParameters
 * object, binding each control to that object and to its site and weather station. Construction
 * runs InitializeComponent and then Initialize, which stores the options, opens the weather
 * database only when its file exists, and makes sure a site and a station are present. The Load
 * event adds the main data bindings. The site and station bindings are torn down and rebuilt
 * whenever the selected site or station changes. Actions that need the weather database first call
 * WeatherDatabaseIsAvailable, which can offer to download and run the database installer. A hidden
 * Ctrl+Shift+Alt+B shortcut toggles the mode checkboxes and the meter radius box.
 */
using Valrefen.Core;
using Valrefen.Helios;
using Valrefen.Helios.Globals;
using Valrefen.UI;
using Valrefen.WeatherData;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Windows.Forms;

namespace Valrefen.HeliosViewer
{

    [DesignerGenerated()]
    [SupportedOSPlatform("windows")]
    public class DaylightParametersForm : ValrefenForm
    {

        /// <summary>
        /// Backing field for Daylighting; always set through the property so the UpdatePerezSkyData
        /// handler moves with it.
        /// </summary>
        private DaylightParameters _Daylighting;

        /// <summary>
        /// Stays null when the weather database file did not exist at Initialize; every database
        /// action tests this through WeatherDatabaseIsAvailable.
        /// </summary>
        private WeatherDatabase WeatherDb;

        /// <summary>
        /// Sites read from the database, with AdditionalSites inserted ahead of them; cbxSite uses
        /// this list as its data source and looks up selections in it by Index.
        /// </summary>
        private List<WeatherSite> Sites;

        /// <summary>
        /// True while LoadSites rebinds cbxSite, so that cbxSite_SelectedIndexChanged does not
        /// overwrite Daylighting.Site with the combo box's transient selection.
        /// </summary>
        private bool LoadingSites;

        private string WeatherDatabaseFilePath;

        private string SiteDatabaseFilePath;

        /// <summary>
        /// Copy of the site as it was when the form was initialized, made with the WeatherSite copy
        /// constructor.
        /// </summary>
        private WeatherSite InitialSite;

        /// <summary>
        /// Site applied by btnDefaultSite; when it is null the button is hidden.
        /// </summary>
        private WeatherSite DefaultSite;

        private double DefaultNorth = 90d; // 90 degrees = North, in SimLux geographic coordinates.

        /// <summary>
        /// Designer container released in Dispose.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Turned off so this dialog does not restore a remembered position.
        /// </summary>
        protected override bool AllowRememberFormPosition { get; set; } = false;

        public virtual DaylightParameters Daylighting
        {
            // Synchronized locks on this form instance, so the getter and setter cannot interleave
            // across threads.
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return _Daylighting;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // Detach from the old object first; otherwise a replaced DaylightParameters would
                // keep raising sky-data updates into this form.
                if (_Daylighting is object)
                {
                    _Daylighting.UpdatePerezSkyData -= Daylighting_UpdatePerezSkyData;
                }

                _Daylighting = value;
                // A null value leaves nothing subscribed.
                if (_Daylighting is object)
                {
                    _Daylighting.UpdatePerezSkyData += Daylighting_UpdatePerezSkyData;
                }
            }
        }

        /// <summary>
        /// Help provider passed to the site manager dialog opened from btnManageSites_Click.
        /// </summary>
        public ValrefenHelpTopicProvider SiteFormHelpTopicProvider { get; set; }

        /// <summary>
        /// Help provider passed to the station manager, both directly and through the site manager
        /// dialog.
        /// </summary>
        public ValrefenHelpTopicProvider StationFormHelpTopicProvider { get; set; }

        /// <summary>
        /// Saved settings for the two manager dialogs, converted with SettingsConversion each time
        /// one is opened.
        /// </summary>
        private ValrefenSettingsProviderInfo StationFormSettings = Valrefen.Helios.Globals.Globals.GetSettingsProviderInfo(HeliosSettingsType.WeatherStationManagerForm);
        private ValrefenSettingsProviderInfo SiteFormSettings = Valrefen.Helios.Globals.Globals.GetSettingsProviderInfo(HeliosSettingsType.WeatherSiteManagerForm);

        /// <summary>
        /// A collection of weather sites that have been specified outside of the SimLux Weather Database.
        /// </summary>
        private List<WeatherSite> AdditionalSites = new List<WeatherSite>();

        /// <summary>
        /// Initializes a new instance of the <see cref="DaylightParametersForm"/> class with default values.
        /// </summary>
        public DaylightParametersForm() : base()
        {
            // The controls must exist before Initialize touches them.
            InitializeComponent();
            // Default form: no parameters, editing off, only electric lighting allowed, no
            // database paths, north at 90 and no extra sites.
            Initialize(null, false, false, true, false, null, null, null, null, 90d, null);
        }

        public DaylightParametersForm(DaylightParameters parameters, bool enableEditParameters, bool enableDaylightingAllowed, bool enableElectricLightAllowed, bool enableAnnualDaylightAllowed, string siteDatabaseFilePath, string weatherDatabaseFilePath, ValrefenSettingsProviderInfo info, ValrefenHelpTopicProvider help) : base(info, help)
        {
            // Same as the full constructor, without a default site, with north at 90 and with no
            // additional sites.
            InitializeComponent();
            Initialize(parameters, enableEditParameters, enableDaylightingAllowed, enableElectricLightAllowed, enableAnnualDaylightAllowed, siteDatabaseFilePath, weatherDatabaseFilePath, null, null, 90d, null);
        }

        public DaylightParametersForm(DaylightParameters parameters, bool enableEditParameters, bool enableDaylightingAllowed, bool enableElectricLightAllowed, bool enableAnnualDaylightAllowed, string siteDatabaseFilePath, string weatherDatabaseFilePath, WeatherSite defaultSite, string defaultSiteText, double defaultNorth, IEnumerable<WeatherSite> additionalSites, ValrefenSettingsProviderInfo info, ValrefenHelpTopicProvider help) : base(info, help)
        {
            // All options are forwarded unchanged to Initialize.
            InitializeComponent();
            Initialize(parameters, enableEditParameters, enableDaylightingAllowed, enableElectricLightAllowed, enableAnnualDaylightAllowed, siteDatabaseFilePath, weatherDatabaseFilePath, defaultSite, defaultSiteText, defaultNorth, additionalSites);
        }

        private void Initialize(DaylightParameters parameters, bool enableEditParameters, bool enableDaylightingAllowed, bool enableElectricLightAllowed, bool enableAnnualDaylightAllowed, string siteDatabaseFilePath, string weatherDatabaseFilePath, WeatherSite defaultSite, string defaultSiteText, double defaultNorth, IEnumerable<WeatherSite> additionalSites)
        {
            // The window icon is built from the small daylighting bitmap resource.
            Icon = Icon.FromHandle(My.Resources.Resources.DaylightingEnabled_Small.GetHicon());

            // Use default paths if none have been specified.
            if (Debugger.IsAttached)
            {
                // Both paths are replaced only when a debugger is attached and the weather path is
                // empty, so a given site path alone does not stop the replacement.
                if (string.IsNullOrEmpty(weatherDatabaseFilePath))
                {
                    siteDatabaseFilePath = @"C:\ProgramData\Contoso\Shared\Daylighting\SitesDatabase.db";
                    weatherDatabaseFilePath = @"C:\ProgramData\Contoso\Shared\Daylighting\WeatherDatabase_20130416.db";
                }
            }

            // Goes through the property so the UpdatePerezSkyData handler is attached.
            Daylighting = parameters;
            EnableEditParameters = enableEditParameters;
            EnableDaylightingAllowed = enableDaylightingAllowed;
            EnableElectricLightAllowed = enableElectricLightAllowed;
            EnableAnnualDaylightAllowed = enableAnnualDaylightAllowed;
            // Called directly with null arguments to apply the edit and enable state once; at this
            // point the Load bindings are not yet added, so the checkbox still has its designer
            // state.
            chkEnableDaylighting_CheckedChanged(null, null);
            InitialSite = new WeatherSite(Daylighting.Site);
            if (additionalSites is object)
            {
                // Extra sites are kept separately and are placed at the top of the site list each
                // time LoadSites runs.
                AdditionalSites.AddRange(additionalSites);
            }

            SiteDatabaseFilePath = siteDatabaseFilePath;
            WeatherDatabaseFilePath = weatherDatabaseFilePath;
            DefaultSite = defaultSite;
            // Example: a default site named Home with text "Use Office" shows "Use Office"; with
            // null text it shows "Home"; with no site the text is null and the next line hides the
            // button.
            btnDefaultSite.Text = defaultSiteText is object ? defaultSiteText : defaultSite is object ? defaultSite.Name : null; // NOTE: if Site specified, but no alternate text, then use Site.Name.
            btnDefaultSite.Visible = defaultSite is object;
            DefaultNorth = defaultNorth;
            // When the file is missing WeatherDb stays null; the form still opens, and database
            // actions then prompt for installation.
            if (File.Exists(weatherDatabaseFilePath))
            {
                WeatherDb = new WeatherDatabase(siteDatabaseFilePath, weatherDatabaseFilePath);
            }

            // Ensures a site object exists before LoadSites and the bindings read its Index and
            // coordinates.
            if (Daylighting.Site == null)
            {
                Daylighting.Site = new WeatherSite();
            }

            // Runs before LoadSites so a station object exists even when the database is missing
            // and LoadSites returns early.
            UpdateStationFromSite();
            LoadSites();
            // With the flag off, the three mode checkboxes show only if allowed and the meter
            // radius box is hidden.
            ExtraneousCommandsVisible = false;
        }

        /// <summary>
        /// Refills cbxSite from the database and then rebinds the site and station controls;
        /// without a database it does nothing.
        /// </summary>
        private void LoadSites()
        {
            if (!WeatherDatabaseIsAvailable(false))
                return;
            LoadingSites = true;
            Sites = WeatherDb.GetSites();
            // Extra sites go first, so they appear at the top of the drop-down list.
            Sites.InsertRange(0, AdditionalSites);
            cbxSite.DisplayMember = "Name";
            cbxSite.ValueMember = "Index";
            // Setting DataSource and SelectedValue raises SelectedIndexChanged, which is why
            // LoadingSites is set first.
            cbxSite.DataSource = Sites;
            // Selects the entry whose Index equals the current site's Index, so the selection
            // follows the site as it is, not the first list item.
            cbxSite.SelectedValue = Daylighting.Site.Index;
            UpdateStationFromSite();
            UpdateSiteDataBindings();
            UpdateStationDataBindings();
            // Cleared only after the rebinds, so later user selections are copied into
            // Daylighting.Site again.
            LoadingSites = false;
        }

        /// <summary>
        /// Updates the Daylighting.PerezWeatherStation object according to the Daylighting.Site object.
        /// </summary>
        private void UpdateStationFromSite()
        {
            // The station is reloaded by the site's WeatherStationIndex, so the site's station
            // index decides which station is shown.
            if (WeatherDatabaseIsAvailable(false))
            {
                Daylighting.PerezWeatherStation = WeatherDb.GetStation(Daylighting.Site.WeatherStationIndex, false); // NOTE: daylight calcs/validations don't require yearly data, only limited sample.
            }

            // Falls back to an empty station when there is no database or no match, so later code
            // such as the IsValid checks never meets a null station.
            if (Daylighting.PerezWeatherStation == null)
            {
                Daylighting.PerezWeatherStation = new WeatherStation();
            }
        }

        /// <summary>
        /// Bindings are added at Load rather than in the constructor, after Initialize has set the
        /// site and station.
        /// </summary>
        private void DayLightingForm_Load(object sender, EventArgs e)
        {
            UpdateDataBindings();
        }

        /// <summary>
        /// With no DaylightParameters set, no control is bound.
        /// </summary>
        private void UpdateDataBindings()
        {
            if (Daylighting is object)
            {
                ClearDataBindings();
                AddDataBindings();
                UpdateSiteDataBindings();
                UpdateStationDataBindings();
            }
        }

        private void ClearDataBindings()
        {
        }

        private void AddDataBindings()
        {
            // Initializing is held true while the bindings are added and set back to false at the
            // end.
            Daylighting.Initializing = true;
            chkEnableDaylighting.DataBindings.Add((CheckBox x) => x.Checked, Daylighting, (DaylightParameters x) => x.DaylightEnabled, DataSourceUpdateMode.OnPropertyChanged, null);
            chkEnableElectricLight.DataBindings.Add((CheckBox x) => x.Checked, Daylighting, (DaylightParameters x) => x.ElectricEnabled, DataSourceUpdateMode.OnPropertyChanged, null);
            chkEnableAnnualDaylight.DataBindings.Add((CheckBox x) => x.Checked, Daylighting, (DaylightParameters x) => x.AnnualDaylightEnabled, DataSourceUpdateMode.OnPropertyChanged, null);
            txtAnnualDaylightMeterRadius.DataBindings.Add((ValrefenNumericTextbox x) => x.LabelChecked, Daylighting, (DaylightParameters x) => x.AnnualDaylightMeterFixedSize, DataSourceUpdateMode.OnPropertyChanged, null);
            txtAnnualDaylightMeterRadius.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Daylighting, (DaylightParameters x) => x.AnnualDaylightMeterRadius, DataSourceUpdateMode.OnPropertyChanged, null);
            txtTrueNorth.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Daylighting, (DaylightParameters x) => x.CompassNorth, DataSourceUpdateMode.OnPropertyChanged, null);
            // The date picker and the time picker below both bind SpecifiedDateTime; one shows its
            // day and month, the other its hours and minutes.
            txtDate.DataBindings.Add((DateTimePicker x) => x.Value, Daylighting, (DaylightParameters x) => x.SpecifiedDateTime, DataSourceUpdateMode.OnPropertyChanged, null);
            txtTime.DataBindings.Add((DateTimePicker x) => x.Value, Daylighting, (DaylightParameters x) => x.SpecifiedDateTime, DataSourceUpdateMode.OnPropertyChanged, null);
            chkApplyDaylightSavingTime.DataBindings.Add((CheckBox x) => x.Checked, Daylighting, (DaylightParameters x) => x.DaylightSavingTimeEnabled, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDaylightSavingTimeBegin.DataBindings.Add((DateTimePicker x) => x.Value, Daylighting, (DaylightParameters x) => x.DaylightSavingTimeBegin, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDaylightSavingTimeEnd.DataBindings.Add((DateTimePicker x) => x.Value, Daylighting, (DaylightParameters x) => x.DaylightSavingTimeEnd, DataSourceUpdateMode.OnPropertyChanged, null);
            // The DST label is only visible while DaylightSavingTime is true.
            lblDaylightSavingTimeApplied.DataBindings.Add((CheckBox x) => x.Visible, Daylighting, (DaylightParameters x) => x.DaylightSavingTime, DataSourceUpdateMode.OnPropertyChanged, null);
            optGeneralSky.DataBindings.Add((RadioButton x) => x.Checked, Daylighting, (DaylightParameters x) => x.GeneralSky, DataSourceUpdateMode.OnPropertyChanged, null);
            optPerezSky.DataBindings.Add((RadioButton x) => x.Checked, Daylighting, (DaylightParameters x) => x.PerezSky, DataSourceUpdateMode.OnPropertyChanged, null);
            // The list is built by reflection from the public static fields of
            // HR_DaylightSkyCondition, skipping any marked Obsolete, and the list must be set as
            // DataSource before SelectedItem is bound.
            var generalSkyConditions = typeof(HR_DaylightSkyCondition).GetFields(BindingFlags.Public | BindingFlags.Static).Where((field) => !field.IsDefined(typeof(ObsoleteAttribute), false)).Select((x) => (HR_DaylightSkyCondition)x.GetValue(null)).Where((x) => x != HR_DaylightSkyCondition.NotApplicable).ToArray(); // NOTE: Excluding the 'not applicable' setting allows undefined skies to prompt.
            cbxGeneralSkyCondition.DataSource = generalSkyConditions;
            cbxGeneralSkyCondition.DataBindings.Add((ValrefenComboBox x) => x.SelectedItem, Daylighting, (DaylightParameters x) => x.GeneralSkyCondition, DataSourceUpdateMode.OnPropertyChanged, null);
            optIrradiance.DataBindings.Add((RadioButton x) => x.Checked, Daylighting, (DaylightParameters x) => x.PerezIrradiance, DataSourceUpdateMode.OnPropertyChanged, null);
            optIlluminance.DataBindings.Add((RadioButton x) => x.Checked, Daylighting, (DaylightParameters x) => x.PerezIlluminance, DataSourceUpdateMode.OnPropertyChanged, null);
            // The irradiance and illuminance choices can only be picked when the matching Perez
            // data is marked valid.
            optIrradiance.DataBindings.Add((RadioButton x) => x.Enabled, Daylighting, (DaylightParameters x) => x.PerezIrradianceDataIsValid, DataSourceUpdateMode.OnPropertyChanged, null);
            optIlluminance.DataBindings.Add((RadioButton x) => x.Enabled, Daylighting, (DaylightParameters x) => x.PerezIlluminanceDataIsValid, DataSourceUpdateMode.OnPropertyChanged, null);
            cbxDateTimeRetrieval.DataSource = Enum.GetValues(typeof(WeatherDataMatchFlag)).Cast<WeatherDataMatchFlag>().Where((x) => (uint)x != 0U).ToArray(); // NOTE: 0 index is for 'default' setting, not needed anymore.
            // Never means the panels only follow the sky choice; enabling a panel never writes
            // back to the parameters.
            pnlGeneralSky.DataBindings.Add((Panel x) => x.Enabled, Daylighting, (DaylightParameters x) => x.GeneralSky, DataSourceUpdateMode.Never, null);
            pnlPerezSky.DataBindings.Add((Panel x) => x.Enabled, Daylighting, (DaylightParameters x) => x.PerezSky, DataSourceUpdateMode.Never, null);
            // While annual daylight is on, the general sky choice and every date, time and DST
            // control are disabled through AnnualDaylightDisabled.
            optGeneralSky.DataBindings.Add((RadioButton x) => x.Enabled, Daylighting, (DaylightParameters x) => x.AnnualDaylightDisabled, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDate.DataBindings.Add((RadioButton x) => x.Enabled, Daylighting, (DaylightParameters x) => x.AnnualDaylightDisabled, DataSourceUpdateMode.OnPropertyChanged, null);
            txtTime.DataBindings.Add((RadioButton x) => x.Enabled, Daylighting, (DaylightParameters x) => x.AnnualDaylightDisabled, DataSourceUpdateMode.OnPropertyChanged, null);
            chkApplyDaylightSavingTime.DataBindings.Add((RadioButton x) => x.Enabled, Daylighting, (DaylightParameters x) => x.AnnualDaylightDisabled, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDaylightSavingTimeBegin.DataBindings.Add((RadioButton x) => x.Enabled, Daylighting, (DaylightParameters x) => x.AnnualDaylightDisabled, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDaylightSavingTimeEnd.DataBindings.Add((RadioButton x) => x.Enabled, Daylighting, (DaylightParameters x) => x.AnnualDaylightDisabled, DataSourceUpdateMode.OnPropertyChanged, null);
            Daylighting.Initializing = false;
        }

        /// <summary>
        /// Rebinds the site controls to the current Daylighting.Site; callers use it after the
        /// site's values are replaced so the controls show the new values.
        /// </summary>
        private void UpdateSiteDataBindings()
        {
            txtSiteLatitude.DataBindings.Clear();
            txtSiteLongitude.DataBindings.Clear();
            cbxSite.DataBindings.Clear(); // WARNING: Does not fire change event in ComboBox_TextChanged event handler.
            // OnValidation writes typed latitude and longitude text back to the site only when the
            // control is validated, not on each keystroke.
            txtSiteLatitude.DataBindings.Add((TextBox x) => x.Text, Daylighting.Site, (WeatherSite x) => x.LatitudeText, DataSourceUpdateMode.OnValidation, null);
            txtSiteLongitude.DataBindings.Add((TextBox x) => x.Text, Daylighting.Site, (WeatherSite x) => x.LongitudeText, DataSourceUpdateMode.OnValidation, null);
            cbxSite.DataBindings.Add((TextBox x) => x.Text, Daylighting.Site, (WeatherSite x) => x.Name, DataSourceUpdateMode.OnValidation, null);
            // NOTE: OnValidation fires a change in calling ComboBoxes.
        }

        /// <summary>
        /// Clears every station binding before adding it again, since WinForms rejects a second
        /// binding to the same control property; callers can therefore run it repeatedly.
        /// </summary>
        private void UpdateStationDataBindings()
        {
            txtStationName.DataBindings.Clear();
            txtStationLatitude.DataBindings.Clear();
            txtStationLongitude.DataBindings.Clear();
            cbxDateTimeRetrieval.DataBindings.Clear();
            txtPerezDateTimeRetrieved.DataBindings.Clear();
            txtDewPointTemperature.DataBindings.Clear();
            txtDiffuseHorizontalIrradiance.DataBindings.Clear();
            txtDirectNormalIrradiance.DataBindings.Clear();
            txtDiffuseHorizontalIlluminance.DataBindings.Clear();
            txtDirectNormalIlluminance.DataBindings.Clear();
            if (Daylighting.PerezWeatherStation is null)
            {
                // ClearStation puts in a new empty station and calls this method again, which then
                // takes the binding path below, so the recursion is one level deep.
                ClearStation();
                return;
            }

            txtStationName.DataBindings.Add((TextBox x) => x.Text, Daylighting.PerezWeatherStation, (WeatherStation x) => x.Name, DataSourceUpdateMode.OnPropertyChanged, null);
            txtStationLatitude.DataBindings.Add((TextBox x) => x.Text, Daylighting.PerezWeatherStation, (WeatherStation x) => x.LatitudeText, DataSourceUpdateMode.OnPropertyChanged, null);
            txtStationLongitude.DataBindings.Add((TextBox x) => x.Text, Daylighting.PerezWeatherStation, (WeatherStation x) => x.LongitudeText, DataSourceUpdateMode.OnPropertyChanged, null);
            // The retrieval mode and the sample values are bound to the parameters object, while
            // name and coordinates come from the station itself.
            cbxDateTimeRetrieval.DataBindings.Add((ValrefenComboBox x) => x.SelectedItem, Daylighting, (DaylightParameters x) => x.PerezDateTimeRetrievalMode, DataSourceUpdateMode.OnPropertyChanged, null);
            txtPerezDateTimeRetrieved.DataBindings.Add((TextBox x) => x.Text, Daylighting, (DaylightParameters x) => x.PerezDateTimeRetrievedText, DataSourceUpdateMode.OnPropertyChanged, null);
            txtPerezDateTimeRetrieved.DataBindings.Add((TextBox x) => x.ForeColor, Daylighting, (DaylightParameters x) => x.PerezDateTimeRetrievedTextColor, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDewPointTemperature.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Daylighting, (DaylightParameters x) => x.PerezDewpointTemperature, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDiffuseHorizontalIrradiance.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Daylighting, (DaylightParameters x) => x.PerezDiffuseHorizontalIrradiance, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDirectNormalIrradiance.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Daylighting, (DaylightParameters x) => x.PerezDirectNormalIrradiance, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDiffuseHorizontalIlluminance.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Daylighting, (DaylightParameters x) => x.PerezDiffuseHorizontalIlluminance, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDirectNormalIlluminance.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Daylighting, (DaylightParameters x) => x.PerezDirectNormalIlluminance, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDewPointTemperature.DataBindings.Add((ValrefenNumericTextbox x) => x.TextOverride, Daylighting, (DaylightParameters x) => x.PerezDewPointTemperatureTextOverride, DataSourceUpdateMode.OnPropertyChanged, null);
            // The two irradiance boxes share one override text, and the two illuminance boxes
            // share another.
            txtDiffuseHorizontalIrradiance.DataBindings.Add((ValrefenNumericTextbox x) => x.TextOverride, Daylighting, (DaylightParameters x) => x.PerezIrradianceTextOverride, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDirectNormalIrradiance.DataBindings.Add((ValrefenNumericTextbox x) => x.TextOverride, Daylighting, (DaylightParameters x) => x.PerezIrradianceTextOverride, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDiffuseHorizontalIlluminance.DataBindings.Add((ValrefenNumericTextbox x) => x.TextOverride, Daylighting, (DaylightParameters x) => x.PerezIlluminanceTextOverride, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDirectNormalIlluminance.DataBindings.Add((ValrefenNumericTextbox x) => x.TextOverride, Daylighting, (DaylightParameters x) => x.PerezIlluminanceTextOverride, DataSourceUpdateMode.OnPropertyChanged, null);
            // All five weather value boxes switch read-only together from PerezDataReadOnly.
            txtDewPointTemperature.DataBindings.Add((ValrefenNumericTextbox x) => x.ReadOnly, Daylighting, (DaylightParameters x) => x.PerezDataReadOnly, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDiffuseHorizontalIrradiance.DataBindings.Add((ValrefenNumericTextbox x) => x.ReadOnly, Daylighting, (DaylightParameters x) => x.PerezDataReadOnly, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDirectNormalIrradiance.DataBindings.Add((ValrefenNumericTextbox x) => x.ReadOnly, Daylighting, (DaylightParameters x) => x.PerezDataReadOnly, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDiffuseHorizontalIlluminance.DataBindings.Add((ValrefenNumericTextbox x) => x.ReadOnly, Daylighting, (DaylightParameters x) => x.PerezDataReadOnly, DataSourceUpdateMode.OnPropertyChanged, null);
            txtDirectNormalIlluminance.DataBindings.Add((ValrefenNumericTextbox x) => x.ReadOnly, Daylighting, (DaylightParameters x) => x.PerezDataReadOnly, DataSourceUpdateMode.OnPropertyChanged, null);
        }

        /// <summary>
        /// Opens the site manager on a copy of the current site, so changes reach Daylighting.Site
        /// only through Set after OK.
        /// </summary>
        private void btnManageSites_Click(object sender, EventArgs e)
        {
            if (!WeatherDatabaseIsAvailable(true))
                return;
            using (var form = new WeatherSiteManagerForm(WeatherDb, SettingsConversion.ToUtilities(SiteFormSettings), SiteFormHelpTopicProvider))
            {
                form.SelectedSite = new WeatherSite(Daylighting.Site);
                form.StationFormHelpTopicProvider = StationFormHelpTopicProvider;
                if (form.ShowDialog() == DialogResult.OK)
                {
                    if (form.SelectedSite is object)
                        Daylighting.Site.Set(form.SelectedSite);
                }

                // Reloads the list even after Cancel, since the dialog works on the shared
                // database and the combo box must reflect it.
                LoadSites();
            }
        }

        /// <summary>
        /// Copies the default site into the existing site object and resets north to DefaultNorth.
        /// </summary>
        private void btnDefaultSite_Click(object sender, EventArgs e)
        {
            Daylighting.Site.Set(DefaultSite);

            Daylighting.CompassNorth = DefaultNorth;
            // Only the site bindings are refreshed; the station is left as it was.
            UpdateSiteDataBindings();
        }

        private void cbxSite_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The selected value is converted to an integer and matched to a site's Index in
            // Sites; the first match wins.
            var site = Sites.FirstOrDefault((x) => x.Index == Conversions.ToInteger(cbxSite.SelectedValue));
            // During LoadSites the selection only mirrors the current site, so copying it back is
            // skipped.
            if (!LoadingSites)
            {
                Daylighting.Site.Set(site);
            }

            // The station and both binding sets are refreshed on every selection change, including
            // those during LoadSites.
            UpdateStationFromSite();
            UpdateSiteDataBindings();
            UpdateStationDataBindings();
        }

        /// <summary>
        /// Opens the station manager on the current station; on OK the chosen station and its index
        /// and name are written to the parameters and the site.
        /// </summary>
        private void btnManageStations_Click(object sender, EventArgs e)
        {
            if (!WeatherDatabaseIsAvailable(true))
                return;
            using (var form = new WeatherStationManagerForm(WeatherDb, SettingsConversion.ToUtilities(StationFormSettings), StationFormHelpTopicProvider))
            {
                // WeatherStation.Site is a static member set on the type, so it is set here,
                // before the dialog opens, to the current site.
                WeatherStation.Site = Daylighting.Site;
                if (Daylighting.PerezWeatherStation is object)
                {
                    form.SelectedStation = Daylighting.PerezWeatherStation;
                }

                if (form.ShowDialog() == DialogResult.OK)
                {
                    if (form.SelectedStation is object)
                    {
                        Daylighting.PerezWeatherStation = form.SelectedStation;
                        // Storing the index on the site lets UpdateStationFromSite reload this
                        // same station later.
                        Daylighting.Site.WeatherStationIndex = Daylighting.PerezWeatherStation.Index;
                        Daylighting.Site.WeatherStationName = Daylighting.PerezWeatherStation.Name;
                    }
                }

                // Rebinds even after Cancel, because the dialog was given the live station object
                // rather than a copy.
                UpdateStationDataBindings();
            }
        }

        /// <summary>
        /// Picks the database station nearest the current site and records it on the site by index
        /// and name.
        /// </summary>
        private void btnFindClosestStation_Click(object sender, EventArgs e)
        {
            if (!WeatherDatabaseIsAvailable(true))
                return;
            Daylighting.PerezWeatherStation = WeatherDb.GetClosestStation(Daylighting.Site);
            Daylighting.Site.WeatherStationIndex = Daylighting.PerezWeatherStation.Index;
            Daylighting.Site.WeatherStationName = Daylighting.PerezWeatherStation.Name;
            UpdateStationDataBindings();
        }

        private void btnClearStation_Click(object sender, EventArgs e)
        {
            ClearStation();
        }

        /// <summary>
        /// Zeroes the Perez samples, unlinks the site from any station with index 0 and an empty
        /// name, and installs an empty station before rebinding.
        /// </summary>
        private void ClearStation()
        {
            Daylighting.PerezDirectNormalIrradiance = 0d;
            Daylighting.PerezDiffuseHorizontalIrradiance = 0d;
            Daylighting.PerezDirectNormalIlluminance = 0d;
            Daylighting.PerezDiffuseHorizontalIlluminance = 0d;
            Daylighting.PerezDewpointTemperature = 0d;
            Daylighting.Site.WeatherStationIndex = 0;
            Daylighting.Site.WeatherStationName = "";
            Daylighting.PerezWeatherStation = new WeatherStation();
            UpdateStationDataBindings();
        }

        /// <summary>
        /// Runs when the parameters raise UpdatePerezSkyData; it fetches the weather sample for
        /// CalculationDateTime and copies it into the Perez fields.
        /// </summary>
        private void Daylighting_UpdatePerezSkyData(object sender, EventArgs e)
        {
            if (Daylighting.PerezWeatherStation is null)
            {
                ClearPerezWeatherData();
                return;
            }

            // The install prompt is only offered when a Perez sky is chosen and the station is
            // valid; otherwise a missing database just ends the update silently.
            if (!WeatherDatabaseIsAvailable(Daylighting.PerezSky && Daylighting.PerezWeatherStation.IsValid))
                return;
            SearchResultFlag searchFlags = default; // NOTE: searchResult is not used, but is a required parameter.
            // Looks up the station's weather data for the calculation date and time using the
            // chosen retrieval mode.
            var station = WeatherDb.GetStation(Daylighting.PerezWeatherStation.Index, Daylighting.CalculationDateTime, Daylighting.PerezDateTimeRetrievalMode, ref searchFlags);
            // A missing station or an empty sample list resets the retrieved time and validity
            // flags instead of copying old values.
            if (station is null || station.WeatherData is null || station.WeatherData.Count <= 0)
            {
                ClearPerezWeatherData();
                return;
            }

            // Only the first returned sample is used.
            Daylighting.PerezDateTimeRetrieved = station.WeatherData[0].PerezSample;
            Daylighting.PerezDewpointTemperature = station.WeatherData[0].DewPointTemperature;
            Daylighting.PerezIrradianceDataIsValid = station.WeatherData[0].IrradianceDataIsValid;
            Daylighting.PerezDiffuseHorizontalIrradiance = station.WeatherData[0].DiffuseHorizontalIrradiance;
            Daylighting.PerezDirectNormalIrradiance = station.WeatherData[0].DirectNormalIrradiance;
        }

        /// <summary>
        /// Resets the retrieved time to DateTime's default value and marks both data kinds invalid;
        /// the numeric sample values are left as they are.
        /// </summary>
        private void ClearPerezWeatherData()
        {
            Daylighting.PerezDateTimeRetrieved = new DateTime();
            Daylighting.PerezIrradianceDataIsValid = false;
            Daylighting.PerezIlluminanceDataIsValid = false;
        }

        /// <summary>
        /// Returns true only when WeatherDb was opened; after a download it still returns false,
        /// because WeatherDb is not reopened here.
        /// </summary>
        private bool WeatherDatabaseIsAvailable(bool showMessage = true)
        {
            if (WeatherDb is null)
            {
                if (showMessage && MessageBox.Show($"The Weather Database is required for this function.{Environment.NewLine}{Environment.NewLine}Would you like to download and install it now (~150 MB)?", "Install Weather Database", MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    DownloadAndInstallWeatherDatabase();
                }

                return false;
            }

            return true;
        }

        private void DownloadAndInstallWeatherDatabase()
        {
            try
            {
                var currentUri = "https://downloads.example/Downloads/Support/WeatherDatabase-20130416_Setup.exe";
                // The installer is saved next to the weather database file; when that path has no
                // directory part, Path.Combine throws and the outer catch logs the download
                // failure.
                var destinationFilePath = Path.Combine(Path.GetDirectoryName(WeatherDatabaseFilePath), "WeatherDatabase-20130416_Setup.exe");
                // Continues only when the download helper reports success.
                if (Web.DownloadFileSynchronousWithUI(currentUri, destinationFilePath))
                {
                    try
                    {
                        using (var process = new Process())
                        {
                            process.StartInfo.FileName = destinationFilePath;
                            process.Start();
                            // Blocks until the installer exits, and an exit code of 0 is taken as
                            // success.
                            process.WaitForExit();
                            if (process.ExitCode == 0)
                            {
                                MessageBox.Show($"Installation complete.{Environment.NewLine}{Environment.NewLine}You must restart this command.", "Install Weather Database");
                                // Closing forces the command to be run again, so Initialize can
                                // open the newly installed database.
                                Close(); // NOTE: require restart, or else assembly and database references above will be 'nothing'
                            }
                            else
                            {
                                MessageBox.Show($"Installation cancelled or unsuccessful.{Environment.NewLine}{Environment.NewLine}Please try again.", "Install Weather Database");
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // An installer start failure is logged; the form stays open.
                        ex.Log("Could not install weather database.");
                    }
                }
            }
            catch (Exception ex)
            {
                ex.Log("Could not download weather database.");
            }
        }

        /// <summary>
        /// Lets the shortcut be handled before the base dialog key handling; returning true
        /// consumes the key.
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Implement Ctrl+Shift+Alt+B key to toggle extraneous commands.
            var e = new KeyEventArgs(keyData);
            ProcessKey(e);
            if (e.Handled)
                return true;
            return base.ProcessDialogKey(keyData);
        }

        private void ProcessKey(KeyEventArgs e)
        {
            // All three modifiers must be held together with B; any other combination falls
            // through to the base handling.
            if (e.Modifiers == (Keys.Control | Keys.Alt | Keys.Shift) & e.KeyCode == Keys.B)
            {
                ExtraneousCommandsVisible = !ExtraneousCommandsVisible;
                e.Handled = true;
            }
        }

        /// <summary>
        /// When on, shows all three mode checkboxes and the meter radius box; when off, each
        /// checkbox follows its allowed flag and the radius box is hidden.
        /// </summary>
        private bool ExtraneousCommandsVisible
        {
            get
            {
                return _ExtraneousCommandsVisible;
            }

            set
            {
                _ExtraneousCommandsVisible = value;
                if (value)
                {
                    chkEnableDaylighting.Visible = value;
                    chkEnableElectricLight.Visible = value;
                    chkEnableAnnualDaylight.Visible = value;
                }
                else
                {
                    chkEnableDaylighting.Visible = EnableDaylightingAllowed;
                    chkEnableElectricLight.Visible = EnableElectricLightAllowed;
                    chkEnableAnnualDaylight.Visible = EnableAnnualDaylightAllowed;
                }

                txtAnnualDaylightMeterRadius.Visible = value;
            }
        }

        private bool _ExtraneousCommandsVisible;
        private bool EnableEditParameters;
        private bool EnableDaylightingAllowed;
        private bool EnableElectricLightAllowed;
        private bool EnableAnnualDaylightAllowed;

        /// <summary>
        /// Editing rights control everything: the mode checkboxes, groups and OK need
        /// EnableEditParameters, and the groups also need daylighting checked.
        /// </summary>
        private void chkEnableDaylighting_CheckedChanged(object sender, EventArgs e)
        {
            bool isEnabled = EnableEditParameters && chkEnableDaylighting.Checked;
            chkEnableAnnualDaylight.Enabled = isEnabled;
            chkEnableDaylighting.Enabled = EnableEditParameters;
            chkEnableElectricLight.Enabled = isEnabled;
            grpSiteInformation.Enabled = isEnabled;
            grpDateTime.Enabled = isEnabled;
            grpSkyCondition.Enabled = isEnabled;
            // Without edit rights OK is disabled and hidden, and the cancel button reads Close
            // instead.
            btnOK.Enabled = EnableEditParameters;
            {
                var withBlock = btnOK;
                withBlock.Visible = EnableEditParameters;
            }

            {
                var withBlock1 = btnCancel;
                if (EnableEditParameters)
                {
                    withBlock1.Text = "Cancel";
                }
                else
                {
                    withBlock1.Text = "Close";
                }
            }
        }

        /// <summary>
        /// Turning on annual simulation needs the database and a valid station; if there is no
        /// database, the box is unchecked again.
        /// </summary>
        private void chkEnableAnnualDaylight_CheckedChanged(object sender, EventArgs e)
        {
            if (chkEnableAnnualDaylight.Checked)
            {
                // Clear Station is disabled while annual simulation is on, so the station cannot
                // be removed.
                btnClearStation.Enabled = false;
                if (!WeatherDatabaseIsAvailable(showMessage: true))
                {
                    // Unchecking raises this handler again through the else branch, which enables
                    // Clear Station again.
                    chkEnableAnnualDaylight.Checked = false;
                    return;
                }

                // When no valid station is set yet, the closest one is chosen and linked to the
                // site, and AnnualDaylightEnabled is set directly as well.
                if (!Daylighting.PerezWeatherStation.IsValid)
                {
                    Daylighting.PerezWeatherStation = WeatherDb.GetClosestStation(Daylighting.Site);
                    Daylighting.Site.WeatherStationIndex = Daylighting.PerezWeatherStation.Index;
                    Daylighting.Site.WeatherStationName = Daylighting.PerezWeatherStation.Name;
                    Daylighting.AnnualDaylightEnabled = true;
                    UpdateStationDataBindings();
                }
            }
            else
            {
                btnClearStation.Enabled = true;
            }
        }

        /// <summary>
        /// Disposes the designer components, and always calls the base Dispose through finally even
        /// if that throws.
        /// </summary>
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components is object)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(DaylightParametersForm));
            lblSiteName = new Label();
            chkEnableDaylighting = new CheckBox();
            chkEnableDaylighting.CheckedChanged += new EventHandler(chkEnableDaylighting_CheckedChanged);
            chkEnableElectricLight = new CheckBox();
            grpSiteInformation = new GroupBox();
            btnDefaultSite = new Button();
            btnDefaultSite.Click += new EventHandler(btnDefaultSite_Click);
            txtSiteLongitude = new TextBox();
            lblSiteLongitude = new Label();
            txtSiteLatitude = new TextBox();
            lblSiteLatitude = new Label();
            cbxSite = new ValrefenComboBox();
            cbxSite.SelectedIndexChanged += new EventHandler(cbxSite_SelectedIndexChanged);
            txtTrueNorth = new ValrefenNumericTextbox();
            btnSetNorth = new Button();
            btnManageSites = new Button();
            btnManageSites.Click += new EventHandler(btnManageSites_Click);
            grpDateTime = new GroupBox();
            lblTime = new Label();
            Label2 = new Label();
            lblDaylightSavingTimeApplied = new Label();
            txtDaylightSavingTimeEnd = new DateTimePicker();
            txtDaylightSavingTimeBegin = new DateTimePicker();
            txtAzimuthAngle = new ValrefenNumericTextbox();
            txtAltitudeAngle = new ValrefenNumericTextbox();
            txtTime = new DateTimePicker();
            txtDate = new DateTimePicker();
            chkApplyDaylightSavingTime = new CheckBox();
            lblDate = new Label();
            grpSkyCondition = new GroupBox();
            optPerezSky = new RadioButton();
            optGeneralSky = new RadioButton();
            pnlPerezSky = new Panel();
            txtStationName = new TextBox();
            optIrradiance = new RadioButton();
            optIlluminance = new RadioButton();
            txtDiffuseHorizontalIlluminance = new ValrefenNumericTextbox();
            txtDewPointTemperature = new ValrefenNumericTextbox();
            txtDirectNormalIlluminance = new ValrefenNumericTextbox();
            txtDiffuseHorizontalIrradiance = new ValrefenNumericTextbox();
            txtDirectNormalIrradiance = new ValrefenNumericTextbox();
            btnFindClosestStation = new Button();
            btnFindClosestStation.Click += new EventHandler(btnFindClosestStation_Click);
            lblPerezDateTimeRetrieved = new Label();
            cbxDateTimeRetrieval = new ValrefenComboBox();
            txtPerezDateTimeRetrieved = new TextBox();
            lblStationLatitude = new Label();
            lblPerezDateTimeRetrieval = new Label();
            txtStationLatitude = new TextBox();
            lblStationLongitude = new Label();
            btnClearStation = new Button();
            btnClearStation.Click += new EventHandler(btnClearStation_Click);
            btnManageStations = new Button();
            btnManageStations.Click += new EventHandler(btnManageStations_Click);
            txtStationLongitude = new TextBox();
            lblStationName = new Label();
            Label3 = new Label();
            pnlGeneralSky = new Panel();
            Label1 = new Label();
            cbxGeneralSkyCondition = new ValrefenComboBox();
            btnCancel = new Button();
            btnOK = new Button();
            ValrefenHelpButton1 = new ValrefenHelpButton();
            txtAnnualDaylightMeterRadius = new ValrefenNumericTextbox();
            FlowLayoutPanel1 = new FlowLayoutPanel();
            chkEnableAnnualDaylight = new CheckBox();
            chkEnableAnnualDaylight.CheckedChanged += new EventHandler(chkEnableAnnualDaylight_CheckedChanged);
            grpSiteInformation.SuspendLayout();
            grpDateTime.SuspendLayout();
            grpSkyCondition.SuspendLayout();
            pnlPerezSky.SuspendLayout();
            pnlGeneralSky.SuspendLayout();
            FlowLayoutPanel1.SuspendLayout();
            SuspendLayout();
            // 
            // lblSiteName
            // 
            lblSiteName.AutoSize = true;
            lblSiteName.Location = new Point(20, 27);
            lblSiteName.Name = "lblSiteName";
            lblSiteName.Size = new Size(56, 13);
            lblSiteName.TabIndex = 3;
            lblSiteName.Text = "Site Name";
            // 
            // chkEnableDaylighting
            // 
            chkEnableDaylighting.Appearance = Appearance.Button;
            chkEnableDaylighting.AutoSize = true;
            chkEnableDaylighting.CheckAlign = ContentAlignment.MiddleCenter;
            chkEnableDaylighting.Image = My.Resources.Resources.DaylightingEnabled_Large;
            chkEnableDaylighting.ImageAlign = ContentAlignment.MiddleLeft;
            chkEnableDaylighting.Location = new Point(3, 3);
            chkEnableDaylighting.Name = "chkEnableDaylighting";
            chkEnableDaylighting.Size = new Size(137, 38);
            chkEnableDaylighting.TabIndex = 3;
            chkEnableDaylighting.Text = "Enable Daylighting";

            chkEnableDaylighting.TextImageRelation = TextImageRelation.ImageBeforeText;
            chkEnableDaylighting.UseVisualStyleBackColor = true;
            // 
            // chkEnableElectricLight
            // 
            chkEnableElectricLight.Appearance = Appearance.Button;
            chkEnableElectricLight.AutoSize = true;
            chkEnableElectricLight.Image = My.Resources.Resources.DaylightingElectricEnabled_Large;
            chkEnableElectricLight.ImageAlign = ContentAlignment.MiddleLeft;
            chkEnableElectricLight.Location = new Point(146, 3);
            chkEnableElectricLight.Name = "chkEnableElectricLight";
            chkEnableElectricLight.Size = new Size(160, 38);
            chkEnableElectricLight.TabIndex = 4;
            chkEnableElectricLight.Text = "Enable Electric Lighting";

            chkEnableElectricLight.TextImageRelation = TextImageRelation.ImageBeforeText;
            chkEnableElectricLight.UseVisualStyleBackColor = true;
            // 
            // grpSiteInformation
            // 
            grpSiteInformation.Controls.Add(btnDefaultSite);
            grpSiteInformation.Controls.Add(txtSiteLongitude);
            grpSiteInformation.Controls.Add(lblSiteLongitude);
            grpSiteInformation.Controls.Add(txtSiteLatitude);
            grpSiteInformation.Controls.Add(lblSiteLatitude);
            grpSiteInformation.Controls.Add(cbxSite);
            grpSiteInformation.Controls.Add(txtTrueNorth);
            grpSiteInformation.Controls.Add(btnSetNorth);
            grpSiteInformation.Controls.Add(btnManageSites);
            grpSiteInformation.Controls.Add(lblSiteName);
            grpSiteInformation.Location = new Point(12, 61);
            grpSiteInformation.Margin = new Padding(3, 6, 3, 3);
            grpSiteInformation.Name = "grpSiteInformation";
            grpSiteInformation.Padding = new Padding(12, 6, 12, 6);
            grpSiteInformation.Size = new Size(766, 150);
            grpSiteInformation.TabIndex = 6;
            grpSiteInformation.TabStop = false;
            grpSiteInformation.Text = "Site Information";
            // 
            // btnDefaultSite
            // 
            btnDefaultSite.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnDefaultSite.Location = new Point(651, 50);
            btnDefaultSite.Name = "btnDefaultSite";
            btnDefaultSite.Size = new Size(100, 23);
            btnDefaultSite.TabIndex = 7;
            btnDefaultSite.Text = "Default Site";
            btnDefaultSite.UseVisualStyleBackColor = true;
            // 
            // txtSiteLongitude
            // 
            txtSiteLongitude.Location = new Point(130, 83);
            txtSiteLongitude.Margin = new Padding(3, 3, 3, 9);
            txtSiteLongitude.Name = "txtSiteLongitude";
            txtSiteLongitude.Size = new Size(60, 20);
            txtSiteLongitude.TabIndex = 9;
            txtSiteLongitude.TextAlign = HorizontalAlignment.Right;
            // 
            // lblSiteLongitude
            // 
            lblSiteLongitude.AutoSize = true;
            lblSiteLongitude.Location = new Point(20, 86);
            lblSiteLongitude.Name = "lblSiteLongitude";
            lblSiteLongitude.Size = new Size(75, 13);
            lblSiteLongitude.TabIndex = 19;
            lblSiteLongitude.Text = "Site Longitude";
            // 
            // txtSiteLatitude
            // 
            txtSiteLatitude.Location = new Point(130, 57);
            txtSiteLatitude.Name = "txtSiteLatitude";
            txtSiteLatitude.Size = new Size(60, 20);
            txtSiteLatitude.TabIndex = 8;
            txtSiteLatitude.TextAlign = HorizontalAlignment.Right;
            // 
            // lblSiteLatitude
            // 
            lblSiteLatitude.AutoSize = true;
            lblSiteLatitude.Location = new Point(20, 60);
            lblSiteLatitude.Name = "lblSiteLatitude";
            lblSiteLatitude.Size = new Size(66, 13);
            lblSiteLatitude.TabIndex = 17;
            lblSiteLatitude.Text = "Site Latitude";
            // 
            // cbxSite
            // 
            cbxSite.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            cbxSite.AutoCompleteMode = AutoCompleteMode.Suggest;
            cbxSite.AutoCompleteSource = AutoCompleteSource.ListItems;
            cbxSite.FormattingEnabled = true;
            cbxSite.Location = new Point(130, 24);
            cbxSite.Margin = new Padding(3, 3, 3, 9);
            cbxSite.Name = "cbxSite";
            cbxSite.Size = new Size(515, 21);
            cbxSite.TabIndex = 5;
            // 
            // txtTrueNorth
            // 
            txtTrueNorth.BackColor = Color.Transparent;
            txtTrueNorth.BoundingMode = ValueBoundingMode.Angle;
            txtTrueNorth.DisplayUnits = Valrefen.Core.Units.Degrees;
            txtTrueNorth.DisplayValue = 0d;
            txtTrueNorth.DisplayValueIncrement = 0d;
            txtTrueNorth.Expression = null;
            txtTrueNorth.Format = "0.###";
            txtTrueNorth.HideText = false;
            txtTrueNorth.Label = "True North";
            txtTrueNorth.LabelBold = false;
            txtTrueNorth.LabelChecked = false;
            txtTrueNorth.LabelMode = NumericTextboxLabelMode.Standard;
            txtTrueNorth.LabelTextAlign = ContentAlignment.TopLeft;
            txtTrueNorth.LabelTooltip = "";
            txtTrueNorth.LabelVisible = true;
            txtTrueNorth.LabelWidth = 110;
            txtTrueNorth.Location = new Point(20, 115);
            txtTrueNorth.MaximumValue = 359d;
            txtTrueNorth.MinimumSize = new Size(60, 20);
            txtTrueNorth.MinimumValue = -359d;
            txtTrueNorth.Name = "txtTrueNorth";
            txtTrueNorth.Parameters = (Dictionary<string, double>)resources.GetObject("txtTrueNorth.Parameters");
            txtTrueNorth.Precision = 2;
            txtTrueNorth.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
            txtTrueNorth.ReadOnly = false;
            txtTrueNorth.ShowText = true;
            txtTrueNorth.Size = new Size(200, 21);
            txtTrueNorth.TabIndex = 10;
            txtTrueNorth.TextBoxBackColor = SystemColors.Window;
            txtTrueNorth.TextOverride = null;
            txtTrueNorth.TextOverrideEnabled = false;
            txtTrueNorth.UnitsVisible = true;
            txtTrueNorth.UnitsWidth = 30;
            txtTrueNorth.Value = 0d;
            txtTrueNorth.ValueBold = false;
            txtTrueNorth.ValueMode = NumericTextboxValueMode.DisplayValue;
            txtTrueNorth.ValueUnits = Valrefen.Core.Units.Degrees;
            txtTrueNorth.ValueUpdateDelayInterval = 1000;
            txtTrueNorth.ValueUpdateMode = ValueUpdateMode.OnChange;
            txtTrueNorth.ValueVisible = true;
            txtTrueNorth.ValueWidth = 60;
            txtTrueNorth.Writeable = true;
            // 
            // btnSetNorth
            // 
            btnSetNorth.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnSetNorth.Location = new Point(651, 112);
            btnSetNorth.Name = "btnSetNorth";
            btnSetNorth.Size = new Size(100, 23);
            btnSetNorth.TabIndex = 11;
            btnSetNorth.Text = "Set North...";
            btnSetNorth.UseVisualStyleBackColor = true;
            btnSetNorth.Visible = false;
            // 
            // btnManageSites
            // 
            btnManageSites.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnManageSites.Location = new Point(651, 22);
            btnManageSites.Name = "btnManageSites";
            btnManageSites.Size = new Size(100, 23);
            btnManageSites.TabIndex = 6;
            btnManageSites.Text = "Sites...";
            btnManageSites.UseVisualStyleBackColor = true;
            // 
            // grpDateTime
            // 
            grpDateTime.Controls.Add(lblTime);
            grpDateTime.Controls.Add(Label2);
            grpDateTime.Controls.Add(lblDaylightSavingTimeApplied);
            grpDateTime.Controls.Add(txtDaylightSavingTimeEnd);
            grpDateTime.Controls.Add(txtDaylightSavingTimeBegin);
            grpDateTime.Controls.Add(txtAzimuthAngle);
            grpDateTime.Controls.Add(txtAltitudeAngle);
            grpDateTime.Controls.Add(txtTime);
            grpDateTime.Controls.Add(txtDate);
            grpDateTime.Controls.Add(chkApplyDaylightSavingTime);
            grpDateTime.Controls.Add(lblDate);
            grpDateTime.Location = new Point(12, 217);
            grpDateTime.Name = "grpDateTime";
            grpDateTime.Padding = new Padding(12, 6, 12, 6);
            grpDateTime.Size = new Size(766, 79);
            grpDateTime.TabIndex = 11;
            grpDateTime.TabStop = false;
            grpDateTime.Text = "Date && Time";
            // 
            // lblTime
            // 
            lblTime.AutoSize = true;
            lblTime.Location = new Point(20, 51);
            lblTime.Name = "lblTime";
            lblTime.Size = new Size(30, 13);
            lblTime.TabIndex = 4;
            lblTime.Text = "Time";
            // 
            // Label2
            // 
            Label2.AutoSize = true;
            Label2.Location = new Point(308, 51);
            Label2.Name = "Label2";
            Label2.Size = new Size(49, 13);
            Label2.TabIndex = 30;
            Label2.Text = "Between";
            Label2.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDaylightSavingTimeApplied
            // 
            lblDaylightSavingTimeApplied.AutoSize = true;
            lblDaylightSavingTimeApplied.Location = new Point(236, 51);
            lblDaylightSavingTimeApplied.Name = "lblDaylightSavingTimeApplied";
            lblDaylightSavingTimeApplied.Size = new Size(29, 13);
            lblDaylightSavingTimeApplied.TabIndex = 29;
            lblDaylightSavingTimeApplied.Text = "DST";
            lblDaylightSavingTimeApplied.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // txtDaylightSavingTimeEnd
            // 
            txtDaylightSavingTimeEnd.CustomFormat = "MMM dd";
            txtDaylightSavingTimeEnd.Format = DateTimePickerFormat.Custom;
            txtDaylightSavingTimeEnd.Location = new Point(434, 48);
            txtDaylightSavingTimeEnd.Name = "txtDaylightSavingTimeEnd";
            txtDaylightSavingTimeEnd.Size = new Size(60, 20);
            txtDaylightSavingTimeEnd.TabIndex = 26;
            txtDaylightSavingTimeEnd.Value = new DateTime(2012, 4, 12, 0, 0, 0, 0);
            // 
            // txtDaylightSavingTimeBegin
            // 
            txtDaylightSavingTimeBegin.CustomFormat = "MMM dd";
            txtDaylightSavingTimeBegin.Format = DateTimePickerFormat.Custom;
            txtDaylightSavingTimeBegin.Location = new Point(368, 48);
            txtDaylightSavingTimeBegin.Name = "txtDaylightSavingTimeBegin";
            txtDaylightSavingTimeBegin.Size = new Size(60, 20);
            txtDaylightSavingTimeBegin.TabIndex = 24;
            txtDaylightSavingTimeBegin.Value = new DateTime(2012, 4, 12, 0, 0, 0, 0);
            // 
            // txtAzimuthAngle
            // 
            txtAzimuthAngle.BackColor = Color.Transparent;
            txtAzimuthAngle.BoundingMode = ValueBoundingMode.Angle;
            txtAzimuthAngle.DisplayUnits = Valrefen.Core.Units.Degrees;
            txtAzimuthAngle.DisplayValue = 0d;
            txtAzimuthAngle.DisplayValueIncrement = 0d;
            txtAzimuthAngle.Expression = null;
            txtAzimuthAngle.Format = "0.###";
            txtAzimuthAngle.HideText = false;
            txtAzimuthAngle.Label = "Solar Azimuth Angle";
            txtAzimuthAngle.LabelBold = false;
            txtAzimuthAngle.LabelChecked = false;
            txtAzimuthAngle.LabelMode = NumericTextboxLabelMode.Standard;
            txtAzimuthAngle.LabelTextAlign = ContentAlignment.TopLeft;
            txtAzimuthAngle.LabelTooltip = "";
            txtAzimuthAngle.LabelVisible = true;
            txtAzimuthAngle.LabelWidth = 120;
            txtAzimuthAngle.Location = new Point(541, 48);
            txtAzimuthAngle.MaximumValue = 359d;
            txtAzimuthAngle.MinimumSize = new Size(50, 20);
            txtAzimuthAngle.MinimumValue = -359d;
            txtAzimuthAngle.Name = "txtAzimuthAngle";
            txtAzimuthAngle.Parameters = (Dictionary<string, double>)resources.GetObject("txtAzimuthAngle.Parameters");
            txtAzimuthAngle.Precision = 2;
            txtAzimuthAngle.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
            txtAzimuthAngle.ReadOnly = true;
            txtAzimuthAngle.ShowText = true;
            txtAzimuthAngle.Size = new Size(210, 21);
            txtAzimuthAngle.TabIndex = 22;
            txtAzimuthAngle.TextBoxBackColor = SystemColors.Control;
            txtAzimuthAngle.TextOverride = null;
            txtAzimuthAngle.TextOverrideEnabled = false;
            txtAzimuthAngle.UnitsVisible = true;
            txtAzimuthAngle.UnitsWidth = 30;
            txtAzimuthAngle.Value = 0d;
            txtAzimuthAngle.ValueBold = false;
            txtAzimuthAngle.ValueMode = NumericTextboxValueMode.DisplayValue;
            txtAzimuthAngle.ValueUnits = Valrefen.Core.Units.Degrees;
            txtAzimuthAngle.ValueUpdateDelayInterval = 1000;
            txtAzimuthAngle.ValueUpdateMode = ValueUpdateMode.OnChange;
            txtAzimuthAngle.ValueVisible = true;
            txtAzimuthAngle.ValueWidth = 60;
            txtAzimuthAngle.Visible = false;
            txtAzimuthAngle.Writeable = false;
            // 
            // txtAltitudeAngle
            // 
            txtAltitudeAngle.BackColor = Color.Transparent;
            txtAltitudeAngle.BoundingMode = ValueBoundingMode.Angle;
            txtAltitudeAngle.DisplayUnits = Valrefen.Core.Units.Degrees;
            txtAltitudeAngle.DisplayValue = 0d;
            txtAltitudeAngle.DisplayValueIncrement = 0d;
            txtAltitudeAngle.Expression = null;
            txtAltitudeAngle.Format = "0.###";
            txtAltitudeAngle.HideText = false;
            txtAltitudeAngle.Label = "Solar Altitude Angle";
            txtAltitudeAngle.LabelBold = false;
            txtAltitudeAngle.LabelChecked = false;
            txtAltitudeAngle.LabelMode = NumericTextboxLabelMode.Standard;
            txtAltitudeAngle.LabelTextAlign = ContentAlignment.TopLeft;
            txtAltitudeAngle.LabelTooltip = "";
            txtAltitudeAngle.LabelVisible = true;
            txtAltitudeAngle.LabelWidth = 120;
            txtAltitudeAngle.Location = new Point(541, 22);
            txtAltitudeAngle.MaximumValue = 359d;
            txtAltitudeAngle.MinimumSize = new Size(50, 20);
            txtAltitudeAngle.MinimumValue = -359d;
            txtAltitudeAngle.Name = "txtAltitudeAngle";
            txtAltitudeAngle.Parameters = (Dictionary<string, double>)resources.GetObject("txtAltitudeAngle.Parameters");
            txtAltitudeAngle.Precision = 2;
            txtAltitudeAngle.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
            txtAltitudeAngle.ReadOnly = true;
            txtAltitudeAngle.ShowText = true;
            txtAltitudeAngle.Size = new Size(210, 21);
            txtAltitudeAngle.TabIndex = 21;
            txtAltitudeAngle.TextBoxBackColor = SystemColors.Control;
            txtAltitudeAngle.TextOverride = null;
            txtAltitudeAngle.TextOverrideEnabled = false;
            txtAltitudeAngle.UnitsVisible = true;
            txtAltitudeAngle.UnitsWidth = 30;
            txtAltitudeAngle.Value = 0d;
            txtAltitudeAngle.ValueBold = false;
            txtAltitudeAngle.ValueMode = NumericTextboxValueMode.DisplayValue;
            txtAltitudeAngle.ValueUnits = Valrefen.Core.Units.Degrees;
            txtAltitudeAngle.ValueUpdateDelayInterval = 1000;
            txtAltitudeAngle.ValueUpdateMode = ValueUpdateMode.OnChange;
            txtAltitudeAngle.ValueVisible = true;
            txtAltitudeAngle.ValueWidth = 60;
            txtAltitudeAngle.Visible = false;
            txtAltitudeAngle.Writeable = false;
            // 
            // txtTime
            // 
            txtTime.CustomFormat = "HH : mm";
            txtTime.Format = DateTimePickerFormat.Custom;
            txtTime.Location = new Point(130, 48);
            txtTime.Name = "txtTime";
            txtTime.ShowUpDown = true;
            txtTime.Size = new Size(100, 20);
            txtTime.TabIndex = 19;
            // 
            // txtDate
            // 
            txtDate.CustomFormat = "MMM dd";
            txtDate.Format = DateTimePickerFormat.Custom;
            txtDate.Location = new Point(130, 22);
            txtDate.Name = "txtDate";
            txtDate.Size = new Size(100, 20);
            txtDate.TabIndex = 18;
            txtDate.Value = new DateTime(2012, 4, 12, 0, 0, 0, 0);
            // 
            // chkApplyDaylightSavingTime
            // 
            chkApplyDaylightSavingTime.AutoSize = true;
            chkApplyDaylightSavingTime.Location = new Point(311, 24);
            chkApplyDaylightSavingTime.Name = "chkApplyDaylightSavingTime";
            chkApplyDaylightSavingTime.Size = new Size(155, 17);
            chkApplyDaylightSavingTime.TabIndex = 16;
            chkApplyDaylightSavingTime.Text = "Apply Daylight Saving Time";
            chkApplyDaylightSavingTime.UseVisualStyleBackColor = true;
            // 
            // lblDate
            // 
            lblDate.AutoSize = true;
            lblDate.Location = new Point(20, 25);
            lblDate.Name = "lblDate";
            lblDate.Size = new Size(30, 13);
            lblDate.TabIndex = 3;
            lblDate.Text = "Date";
            // 
            // grpSkyCondition
            // 
            grpSkyCondition.Controls.Add(optPerezSky);
            grpSkyCondition.Controls.Add(optGeneralSky);
            grpSkyCondition.Controls.Add(pnlPerezSky);
            grpSkyCondition.Controls.Add(pnlGeneralSky);
            grpSkyCondition.Location = new Point(12, 302);
            grpSkyCondition.Name = "grpSkyCondition";
            grpSkyCondition.Padding = new Padding(12, 12, 12, 6);
            grpSkyCondition.Size = new Size(766, 292);
            grpSkyCondition.TabIndex = 14;
            grpSkyCondition.TabStop = false;
            grpSkyCondition.Text = "Sky Condition";
            // 
            // optPerezSky
            // 
            optPerezSky.AutoSize = true;
            optPerezSky.Location = new Point(15, 85);
            optPerezSky.Margin = new Padding(3, 9, 3, 3);
            optPerezSky.Name = "optPerezSky";
            optPerezSky.Size = new Size(131, 17);
            optPerezSky.TabIndex = 20;
            optPerezSky.TabStop = true;
            optPerezSky.Text = "Perez All-Weather Sky";
            optPerezSky.UseVisualStyleBackColor = true;
            // 
            // optGeneralSky
            // 
            optGeneralSky.AutoSize = true;
            optGeneralSky.Location = new Point(15, 24);
            optGeneralSky.Name = "optGeneralSky";
            optGeneralSky.Size = new Size(83, 17);
            optGeneralSky.TabIndex = 17;
            optGeneralSky.TabStop = true;
            optGeneralSky.Text = "General Sky";
            optGeneralSky.UseVisualStyleBackColor = true;
            // 
            // pnlPerezSky
            // 
            pnlPerezSky.Controls.Add(txtStationName);
            pnlPerezSky.Controls.Add(optIrradiance);
            pnlPerezSky.Controls.Add(optIlluminance);
            pnlPerezSky.Controls.Add(txtDiffuseHorizontalIlluminance);
            pnlPerezSky.Controls.Add(txtDewPointTemperature);
            pnlPerezSky.Controls.Add(txtDirectNormalIlluminance);
            pnlPerezSky.Controls.Add(txtDiffuseHorizontalIrradiance);
            pnlPerezSky.Controls.Add(txtDirectNormalIrradiance);
            pnlPerezSky.Controls.Add(btnFindClosestStation);
            pnlPerezSky.Controls.Add(lblPerezDateTimeRetrieved);
            pnlPerezSky.Controls.Add(cbxDateTimeRetrieval);
            pnlPerezSky.Controls.Add(txtPerezDateTimeRetrieved);
            pnlPerezSky.Controls.Add(lblStationLatitude);
            pnlPerezSky.Controls.Add(lblPerezDateTimeRetrieval);
            pnlPerezSky.Controls.Add(txtStationLatitude);
            pnlPerezSky.Controls.Add(lblStationLongitude);
            pnlPerezSky.Controls.Add(btnClearStation);
            pnlPerezSky.Controls.Add(btnManageStations);
            pnlPerezSky.Controls.Add(txtStationLongitude);
            pnlPerezSky.Controls.Add(lblStationName);
            pnlPerezSky.Controls.Add(Label3);
            pnlPerezSky.Location = new Point(15, 104);
            pnlPerezSky.Name = "pnlPerezSky";
            pnlPerezSky.Size = new Size(741, 183);
            pnlPerezSky.TabIndex = 43;
            // 
            // txtStationName
            // 
            txtStationName.Location = new Point(155, 6);
            txtStationName.Name = "txtStationName";
            txtStationName.ReadOnly = true;
            txtStationName.Size = new Size(475, 20);
            txtStationName.TabIndex = 46;
            // 
            // optIrradiance
            // 
            optIrradiance.AutoSize = true;
            optIrradiance.Location = new Point(387, 105);
            optIrradiance.Name = "optIrradiance";
            optIrradiance.Size = new Size(72, 17);
            optIrradiance.TabIndex = 38;
            optIrradiance.TabStop = true;
            optIrradiance.Text = "Irradiance";
            optIrradiance.UseVisualStyleBackColor = true;
            optIrradiance.Visible = false;
            // 
            // optIlluminance
            // 
            optIlluminance.AutoSize = true;
            optIlluminance.Location = new Point(387, 128);
            optIlluminance.Name = "optIlluminance";
            optIlluminance.Size = new Size(78, 17);
            optIlluminance.TabIndex = 41;
            optIlluminance.TabStop = true;
            optIlluminance.Text = "Illuminance";
            optIlluminance.UseVisualStyleBackColor = true;
            optIlluminance.Visible = false;
            // 
            // txtDiffuseHorizontalIlluminance
            // 
            txtDiffuseHorizontalIlluminance.BackColor = Color.Transparent;
            txtDiffuseHorizontalIlluminance.BoundingMode = ValueBoundingMode.None;
            txtDiffuseHorizontalIlluminance.DisplayUnits = Valrefen.Core.Units.CandelaPerSquareMeter;
            txtDiffuseHorizontalIlluminance.DisplayValue = 0d;
            txtDiffuseHorizontalIlluminance.DisplayValueIncrement = 0d;
            txtDiffuseHorizontalIlluminance.Expression = null;
            txtDiffuseHorizontalIlluminance.Format = "0";
            txtDiffuseHorizontalIlluminance.HideText = false;
            txtDiffuseHorizontalIlluminance.Label = "Diffuse Horizontal Illuminance";
            txtDiffuseHorizontalIlluminance.LabelBold = false;
            txtDiffuseHorizontalIlluminance.LabelChecked = false;
            txtDiffuseHorizontalIlluminance.LabelMode = NumericTextboxLabelMode.Standard;
            txtDiffuseHorizontalIlluminance.LabelTextAlign = ContentAlignment.TopLeft;
            txtDiffuseHorizontalIlluminance.LabelTooltip = "";
            txtDiffuseHorizontalIlluminance.LabelVisible = false;
            txtDiffuseHorizontalIlluminance.LabelWidth = 120;
            txtDiffuseHorizontalIlluminance.Location = new Point(271, 105);
            txtDiffuseHorizontalIlluminance.MaximumValue = 0d;
            txtDiffuseHorizontalIlluminance.MinimumSize = new Size(50, 20);
            txtDiffuseHorizontalIlluminance.MinimumValue = 0d;
            txtDiffuseHorizontalIlluminance.Name = "txtDiffuseHorizontalIlluminance";
            txtDiffuseHorizontalIlluminance.Parameters = (Dictionary<string, double>)resources.GetObject("txtDiffuseHorizontalIlluminance.Parameters");
            txtDiffuseHorizontalIlluminance.Precision = 2;
            txtDiffuseHorizontalIlluminance.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
            txtDiffuseHorizontalIlluminance.ReadOnly = true;
            txtDiffuseHorizontalIlluminance.ShowText = true;
            txtDiffuseHorizontalIlluminance.Size = new Size(110, 21);
            txtDiffuseHorizontalIlluminance.TabIndex = 42;
            txtDiffuseHorizontalIlluminance.TextBoxBackColor = SystemColors.Control;
            txtDiffuseHorizontalIlluminance.TextOverride = "";
            txtDiffuseHorizontalIlluminance.TextOverrideEnabled = false;
            txtDiffuseHorizontalIlluminance.UnitsVisible = true;
            txtDiffuseHorizontalIlluminance.UnitsWidth = 50;
            txtDiffuseHorizontalIlluminance.Value = 0d;
            txtDiffuseHorizontalIlluminance.ValueBold = false;
            txtDiffuseHorizontalIlluminance.ValueMode = NumericTextboxValueMode.DisplayValue;
            txtDiffuseHorizontalIlluminance.ValueUnits = Valrefen.Core.Units.Lux;
            txtDiffuseHorizontalIlluminance.ValueUpdateDelayInterval = 1000;
            txtDiffuseHorizontalIlluminance.ValueUpdateMode = ValueUpdateMode.OnChange;
            txtDiffuseHorizontalIlluminance.ValueVisible = true;
            txtDiffuseHorizontalIlluminance.ValueWidth = 60;
            txtDiffuseHorizontalIlluminance.Visible = false;
            txtDiffuseHorizontalIlluminance.Writeable = false;
            // 
            // txtDewPointTemperature
            // 
            txtDewPointTemperature.BackColor = Color.Transparent;
            txtDewPointTemperature.BoundingMode = ValueBoundingMode.None;
            txtDewPointTemperature.DisplayUnits = Valrefen.Core.Units.Celsius;
            txtDewPointTemperature.DisplayValue = 0d;
            txtDewPointTemperature.DisplayValueIncrement = 0d;
            txtDewPointTemperature.Expression = null;
            txtDewPointTemperature.Format = "0.0";
            txtDewPointTemperature.HideText = false;
            txtDewPointTemperature.Label = "Dew Point";
            txtDewPointTemperature.LabelBold = false;
            txtDewPointTemperature.LabelChecked = false;
            txtDewPointTemperature.LabelMode = NumericTextboxLabelMode.Standard;
            txtDewPointTemperature.LabelTextAlign = ContentAlignment.TopLeft;
            txtDewPointTemperature.LabelTooltip = "";
            txtDewPointTemperature.LabelVisible = true;
            txtDewPointTemperature.LabelWidth = 127;
            txtDewPointTemperature.Location = new Point(28, 157);
            txtDewPointTemperature.MaximumValue = 0d;
            txtDewPointTemperature.MinimumSize = new Size(50, 20);
            txtDewPointTemperature.MinimumValue = 0d;
            txtDewPointTemperature.Name = "txtDewPointTemperature";
            txtDewPointTemperature.Parameters = (Dictionary<string, double>)resources.GetObject("txtDewPointTemperature.Parameters");
            txtDewPointTemperature.Precision = 2;
            txtDewPointTemperature.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
            txtDewPointTemperature.ReadOnly = true;
            txtDewPointTemperature.ShowText = true;
            txtDewPointTemperature.Size = new Size(237, 21);
            txtDewPointTemperature.TabIndex = 44;
            txtDewPointTemperature.TextBoxBackColor = SystemColors.Control;
            txtDewPointTemperature.TextOverride = null;
            txtDewPointTemperature.TextOverrideEnabled = false;
            txtDewPointTemperature.UnitsVisible = true;
            txtDewPointTemperature.UnitsWidth = 50;
            txtDewPointTemperature.Value = 0d;
            txtDewPointTemperature.ValueBold = false;
            txtDewPointTemperature.ValueMode = NumericTextboxValueMode.DisplayValue;
            txtDewPointTemperature.ValueUnits = Valrefen.Core.Units.Celsius;
            txtDewPointTemperature.ValueUpdateDelayInterval = 1000;
            txtDewPointTemperature.ValueUpdateMode = ValueUpdateMode.OnChange;
            txtDewPointTemperature.ValueVisible = true;
            txtDewPointTemperature.ValueWidth = 60;
            txtDewPointTemperature.Writeable = false;
            // 
            // txtDirectNormalIlluminance
            // 
            txtDirectNormalIlluminance.BackColor = Color.Transparent;
            txtDirectNormalIlluminance.BoundingMode = ValueBoundingMode.None;
            txtDirectNormalIlluminance.DisplayUnits = Valrefen.Core.Units.CandelaPerSquareMeter;
            txtDirectNormalIlluminance.DisplayValue = 0d;
            txtDirectNormalIlluminance.DisplayValueIncrement = 0d;
            txtDirectNormalIlluminance.Expression = null;
            txtDirectNormalIlluminance.Format = "0";
            txtDirectNormalIlluminance.HideText = false;
            txtDirectNormalIlluminance.Label = "Direct Normal Illuminance";
            txtDirectNormalIlluminance.LabelBold = false;
            txtDirectNormalIlluminance.LabelChecked = false;
            txtDirectNormalIlluminance.LabelMode = NumericTextboxLabelMode.Standard;
            txtDirectNormalIlluminance.LabelTextAlign = ContentAlignment.TopLeft;
            txtDirectNormalIlluminance.LabelTooltip = "";
            txtDirectNormalIlluminance.LabelVisible = false;
            txtDirectNormalIlluminance.LabelWidth = 120;
            txtDirectNormalIlluminance.Location = new Point(271, 128);
            txtDirectNormalIlluminance.MaximumValue = 0d;
            txtDirectNormalIlluminance.MinimumSize = new Size(50, 20);
            txtDirectNormalIlluminance.MinimumValue = 0d;
            txtDirectNormalIlluminance.Name = "txtDirectNormalIlluminance";
            txtDirectNormalIlluminance.Parameters = (Dictionary<string, double>)resources.GetObject("txtDirectNormalIlluminance.Parameters");
            txtDirectNormalIlluminance.Precision = 2;
            txtDirectNormalIlluminance.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
            txtDirectNormalIlluminance.ReadOnly = true;
            txtDirectNormalIlluminance.ShowText = true;
            txtDirectNormalIlluminance.Size = new Size(110, 21);
            txtDirectNormalIlluminance.TabIndex = 43;
            txtDirectNormalIlluminance.TextBoxBackColor = SystemColors.Control;
            txtDirectNormalIlluminance.TextOverride = null;
            txtDirectNormalIlluminance.TextOverrideEnabled = false;
            txtDirectNormalIlluminance.UnitsVisible = true;
            txtDirectNormalIlluminance.UnitsWidth = 50;
            txtDirectNormalIlluminance.Value = 0d;
            txtDirectNormalIlluminance.ValueBold = false;
            txtDirectNormalIlluminance.ValueMode = NumericTextboxValueMode.DisplayValue;
            txtDirectNormalIlluminance.ValueUnits = Valrefen.Core.Units.Lux;
            txtDirectNormalIlluminance.ValueUpdateDelayInterval = 1000;
            txtDirectNormalIlluminance.ValueUpdateMode = ValueUpdateMode.OnChange;
            txtDirectNormalIlluminance.ValueVisible = true;
            txtDirectNormalIlluminance.ValueWidth = 60;
            txtDirectNormalIlluminance.Visible = false;
            txtDirectNormalIlluminance.Writeable = false;
            // 
            // txtDiffuseHorizontalIrradiance
            // 
            txtDiffuseHorizontalIrradiance.BackColor = Color.Transparent;
            txtDiffuseHorizontalIrradiance.BoundingMode = ValueBoundingMode.None;
            txtDiffuseHorizontalIrradiance.DisplayUnits = Valrefen.Core.Units.WattsPerSquareMeter;
            txtDiffuseHorizontalIrradiance.DisplayValue = 0d;
            txtDiffuseHorizontalIrradiance.DisplayValueIncrement = 0d;
            txtDiffuseHorizontalIrradiance.Expression = null;
            txtDiffuseHorizontalIrradiance.Format = "0";
            txtDiffuseHorizontalIrradiance.HideText = false;
            txtDiffuseHorizontalIrradiance.Label = "Diffuse Horizontal";
            txtDiffuseHorizontalIrradiance.LabelBold = false;
            txtDiffuseHorizontalIrradiance.LabelChecked = false;
            txtDiffuseHorizontalIrradiance.LabelMode = NumericTextboxLabelMode.Standard;
            txtDiffuseHorizontalIrradiance.LabelTextAlign = ContentAlignment.TopLeft;
            txtDiffuseHorizontalIrradiance.LabelTooltip = "";
            txtDiffuseHorizontalIrradiance.LabelVisible = true;
            txtDiffuseHorizontalIrradiance.LabelWidth = 127;
            txtDiffuseHorizontalIrradiance.Location = new Point(28, 105);
            txtDiffuseHorizontalIrradiance.MaximumValue = 0d;
            txtDiffuseHorizontalIrradiance.MinimumSize = new Size(50, 20);
            txtDiffuseHorizontalIrradiance.MinimumValue = 0d;
            txtDiffuseHorizontalIrradiance.Name = "txtDiffuseHorizontalIrradiance";
            txtDiffuseHorizontalIrradiance.Parameters = (Dictionary<string, double>)resources.GetObject("txtDiffuseHorizontalIrradiance.Parameters");
            txtDiffuseHorizontalIrradiance.Precision = 2;
            txtDiffuseHorizontalIrradiance.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
            txtDiffuseHorizontalIrradiance.ReadOnly = true;
            txtDiffuseHorizontalIrradiance.ShowText = true;
            txtDiffuseHorizontalIrradiance.Size = new Size(237, 21);
            txtDiffuseHorizontalIrradiance.TabIndex = 39;
            txtDiffuseHorizontalIrradiance.TextBoxBackColor = SystemColors.Control;
            txtDiffuseHorizontalIrradiance.TextOverride = "";
            txtDiffuseHorizontalIrradiance.TextOverrideEnabled = false;
            txtDiffuseHorizontalIrradiance.UnitsVisible = true;
            txtDiffuseHorizontalIrradiance.UnitsWidth = 50;
            txtDiffuseHorizontalIrradiance.Value = 0d;
            txtDiffuseHorizontalIrradiance.ValueBold = false;
            txtDiffuseHorizontalIrradiance.ValueMode = NumericTextboxValueMode.DisplayValue;
            txtDiffuseHorizontalIrradiance.ValueUnits = Valrefen.Core.Units.WattsPerSquareMeter;
            txtDiffuseHorizontalIrradiance.ValueUpdateDelayInterval = 1000;
            txtDiffuseHorizontalIrradiance.ValueUpdateMode = ValueUpdateMode.OnChange;
            txtDiffuseHorizontalIrradiance.ValueVisible = true;
            txtDiffuseHorizontalIrradiance.ValueWidth = 60;
            txtDiffuseHorizontalIrradiance.Writeable = false;
            // 
            // txtDirectNormalIrradiance
            // 
            txtDirectNormalIrradiance.BackColor = Color.Transparent;
            txtDirectNormalIrradiance.BoundingMode = ValueBoundingMode.None;
            txtDirectNormalIrradiance.DisplayUnits = Valrefen.Core.Units.WattsPerSquareMeter;
            txtDirectNormalIrradiance.DisplayValue = 0d;
            txtDirectNormalIrradiance.DisplayValueIncrement = 0d;
            txtDirectNormalIrradiance.Expression = null;
            txtDirectNormalIrradiance.Format = "0";
            txtDirectNormalIrradiance.HideText = false;
            txtDirectNormalIrradiance.Label = "Direct Normal";
            txtDirectNormalIrradiance.LabelBold = false;
            txtDirectNormalIrradiance.LabelChecked = false;
            txtDirectNormalIrradiance.LabelMode = NumericTextboxLabelMode.Standard;
            txtDirectNormalIrradiance.LabelTextAlign = ContentAlignment.TopLeft;
            txtDirectNormalIrradiance.LabelTooltip = "";
            txtDirectNormalIrradiance.LabelVisible = true;
            txtDirectNormalIrradiance.LabelWidth = 127;
            txtDirectNormalIrradiance.Location = new Point(28, 131);
            txtDirectNormalIrradiance.MaximumValue = 0d;
            txtDirectNormalIrradiance.MinimumSize = new Size(50, 20);
            txtDirectNormalIrradiance.MinimumValue = 0d;
            txtDirectNormalIrradiance.Name = "txtDirectNormalIrradiance";
            txtDirectNormalIrradiance.Parameters = (Dictionary<string, double>)resources.GetObject("txtDirectNormalIrradiance.Parameters");
            txtDirectNormalIrradiance.Precision = 2;
            txtDirectNormalIrradiance.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
            txtDirectNormalIrradiance.ReadOnly = true;
            txtDirectNormalIrradiance.ShowText = true;
            txtDirectNormalIrradiance.Size = new Size(237, 21);
            txtDirectNormalIrradiance.TabIndex = 40;
            txtDirectNormalIrradiance.TextBoxBackColor = SystemColors.Control;
            txtDirectNormalIrradiance.TextOverride = null;
            txtDirectNormalIrradiance.TextOverrideEnabled = false;
            txtDirectNormalIrradiance.UnitsVisible = true;
            txtDirectNormalIrradiance.UnitsWidth = 50;
            txtDirectNormalIrradiance.Value = 0d;
            txtDirectNormalIrradiance.ValueBold = false;
            txtDirectNormalIrradiance.ValueMode = NumericTextboxValueMode.DisplayValue;
            txtDirectNormalIrradiance.ValueUnits = Valrefen.Core.Units.WattsPerSquareMeter;
            txtDirectNormalIrradiance.ValueUpdateDelayInterval = 1000;
            txtDirectNormalIrradiance.ValueUpdateMode = ValueUpdateMode.OnChange;
            txtDirectNormalIrradiance.ValueVisible = true;
            txtDirectNormalIrradiance.ValueWidth = 60;
            txtDirectNormalIrradiance.Writeable = false;
            // 
            // btnFindClosestStation
            // 
            btnFindClosestStation.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnFindClosestStation.Location = new Point(636, 29);
            btnFindClosestStation.Name = "btnFindClosestStation";
            btnFindClosestStation.Size = new Size(100, 23);
            btnFindClosestStation.TabIndex = 36;
            btnFindClosestStation.Text = "Find Closest";
            btnFindClosestStation.UseVisualStyleBackColor = true;
            // 
            // lblPerezDateTimeRetrieved
            // 
            lblPerezDateTimeRetrieved.AutoSize = true;
            lblPerezDateTimeRetrieved.Location = new Point(386, 36);
            lblPerezDateTimeRetrieved.Name = "lblPerezDateTimeRetrieved";
            lblPerezDateTimeRetrieved.Size = new Size(107, 13);
            lblPerezDateTimeRetrieved.TabIndex = 35;
            lblPerezDateTimeRetrieved.Text = "Date/Time Retrieved";
            // 
            // cbxDateTimeRetrieval
            // 
            cbxDateTimeRetrieval.DropDownStyle = ComboBoxStyle.DropDownList;
            cbxDateTimeRetrieval.FormattingEnabled = true;
            cbxDateTimeRetrieval.Items.AddRange(new object[] { "Exact", "Closest" });
            cbxDateTimeRetrieval.Location = new Point(510, 57);
            cbxDateTimeRetrieval.Name = "cbxDateTimeRetrieval";
            cbxDateTimeRetrieval.Size = new Size(120, 21);
            cbxDateTimeRetrieval.TabIndex = 26;
            cbxDateTimeRetrieval.Visible = false;
            // 
            // txtPerezDateTimeRetrieved
            // 
            txtPerezDateTimeRetrieved.BackColor = SystemColors.Control;
            txtPerezDateTimeRetrieved.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, Conversions.ToByte(0));
            txtPerezDateTimeRetrieved.Location = new Point(510, 31);
            txtPerezDateTimeRetrieved.Name = "txtPerezDateTimeRetrieved";
            txtPerezDateTimeRetrieved.ReadOnly = true;
            txtPerezDateTimeRetrieved.Size = new Size(120, 20);
            txtPerezDateTimeRetrieved.TabIndex = 27;
            txtPerezDateTimeRetrieved.Text = "Jan  1, 00:00";
            txtPerezDateTimeRetrieved.TextAlign = HorizontalAlignment.Center;
            // 
            // lblStationLatitude
            // 
            lblStationLatitude.AutoSize = true;
            lblStationLatitude.Location = new Point(25, 36);
            lblStationLatitude.Name = "lblStationLatitude";
            lblStationLatitude.Size = new Size(81, 13);
            lblStationLatitude.TabIndex = 21;
            lblStationLatitude.Text = "Station Latitude";
            // 
            // lblPerezDateTimeRetrieval
            // 
            lblPerezDateTimeRetrieval.AutoSize = true;
            lblPerezDateTimeRetrieval.Location = new Point(386, 62);
            lblPerezDateTimeRetrieval.Name = "lblPerezDateTimeRetrieval";
            lblPerezDateTimeRetrieval.Size = new Size(103, 13);
            lblPerezDateTimeRetrieval.TabIndex = 33;
            lblPerezDateTimeRetrieval.Text = "Date/Time Retrieval";
            lblPerezDateTimeRetrieval.Visible = false;
            // 
            // txtStationLatitude
            // 
            txtStationLatitude.Location = new Point(155, 31);
            txtStationLatitude.Name = "txtStationLatitude";
            txtStationLatitude.ReadOnly = true;
            txtStationLatitude.Size = new Size(60, 20);
            txtStationLatitude.TabIndex = 24;
            txtStationLatitude.TextAlign = HorizontalAlignment.Right;
            // 
            // lblStationLongitude
            // 
            lblStationLongitude.AutoSize = true;
            lblStationLongitude.Location = new Point(25, 62);
            lblStationLongitude.Name = "lblStationLongitude";
            lblStationLongitude.Size = new Size(90, 13);
            lblStationLongitude.TabIndex = 23;
            lblStationLongitude.Text = "Station Longitude";
            // 
            // btnClearStation
            // 
            btnClearStation.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnClearStation.Location = new Point(636, 55);
            btnClearStation.Name = "btnClearStation";
            btnClearStation.Size = new Size(100, 23);
            btnClearStation.TabIndex = 23;
            btnClearStation.Text = "Clear Station";
            btnClearStation.UseVisualStyleBackColor = true;
            // 
            // btnManageStations
            // 
            btnManageStations.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnManageStations.Location = new Point(636, 4);
            btnManageStations.Name = "btnManageStations";
            btnManageStations.Size = new Size(100, 23);
            btnManageStations.TabIndex = 22;
            btnManageStations.Text = "Stations...";
            btnManageStations.UseVisualStyleBackColor = true;
            // 
            // txtStationLongitude
            // 
            txtStationLongitude.Location = new Point(155, 57);
            txtStationLongitude.Name = "txtStationLongitude";
            txtStationLongitude.ReadOnly = true;
            txtStationLongitude.Size = new Size(60, 20);
            txtStationLongitude.TabIndex = 25;
            txtStationLongitude.TextAlign = HorizontalAlignment.Right;
            // 
            // lblStationName
            // 
            lblStationName.AutoSize = true;
            lblStationName.Location = new Point(25, 9);
            lblStationName.Name = "lblStationName";
            lblStationName.Size = new Size(71, 13);
            lblStationName.TabIndex = 21;
            lblStationName.Text = "Station Name";
            // 
            // Label3
            // 
            Label3.AutoSize = true;
            Label3.Location = new Point(154, 90);
            Label3.Name = "Label3";
            Label3.Size = new Size(54, 13);
            Label3.TabIndex = 45;
            Label3.Text = "Irradiance";
            // 
            // pnlGeneralSky
            // 
            pnlGeneralSky.Controls.Add(Label1);
            pnlGeneralSky.Controls.Add(cbxGeneralSkyCondition);
            pnlGeneralSky.Location = new Point(15, 43);
            pnlGeneralSky.Name = "pnlGeneralSky";
            pnlGeneralSky.Size = new Size(742, 30);
            pnlGeneralSky.TabIndex = 42;
            // 
            // Label1
            // 
            Label1.AutoSize = true;
            Label1.Location = new Point(25, 8);
            Label1.Name = "Label1";
            Label1.Size = new Size(52, 13);
            Label1.TabIndex = 38;
            Label1.Text = "Sky Type";
            // 
            // cbxGeneralSkyCondition
            // 
            cbxGeneralSkyCondition.DropDownStyle = ComboBoxStyle.DropDownList;
            cbxGeneralSkyCondition.FormattingEnabled = true;
            cbxGeneralSkyCondition.Location = new Point(155, 5);
            cbxGeneralSkyCondition.Name = "cbxGeneralSkyCondition";
            cbxGeneralSkyCondition.Size = new Size(209, 21);
            cbxGeneralSkyCondition.TabIndex = 18;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Location = new Point(674, 603);
            btnCancel.Margin = new Padding(3, 12, 3, 3);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(75, 23);
            btnCancel.TabIndex = 39;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOK.DialogResult = DialogResult.OK;
            btnOK.Location = new Point(593, 603);
            btnOK.Margin = new Padding(3, 12, 3, 3);
            btnOK.Name = "btnOK";
            btnOK.Size = new Size(75, 23);
            btnOK.TabIndex = 38;
            btnOK.Text = "OK";
            btnOK.UseVisualStyleBackColor = true;
            // 
            // ValrefenHelpButton1
            // 
            ValrefenHelpButton1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            ValrefenHelpButton1.AutoSize = true;
            ValrefenHelpButton1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            ValrefenHelpButton1.BackColor = Color.Transparent;
            ValrefenHelpButton1.Location = new Point(755, 603);
            ValrefenHelpButton1.Margin = new Padding(3, 12, 3, 3);
            ValrefenHelpButton1.Name = "ValrefenHelpButton1";
            ValrefenHelpButton1.ShowParentFormHelp = true;
            ValrefenHelpButton1.Size = new Size(23, 23);
            ValrefenHelpButton1.TabIndex = 40;
            // 
            // txtAnnualDaylightMeterRadius
            // 
            txtAnnualDaylightMeterRadius.BackColor = Color.Transparent;
            txtAnnualDaylightMeterRadius.BoundingMode = ValueBoundingMode.None;
            txtAnnualDaylightMeterRadius.DisplayUnits = Valrefen.Core.Units.Meters;
            txtAnnualDaylightMeterRadius.DisplayValue = 0.123456789d;
            txtAnnualDaylightMeterRadius.DisplayValueIncrement = 0d;
            txtAnnualDaylightMeterRadius.Expression = null;
            txtAnnualDaylightMeterRadius.Format = "0.######";
            txtAnnualDaylightMeterRadius.HideText = false;
            txtAnnualDaylightMeterRadius.Label = "Annual Daylight Meter Radius";
            txtAnnualDaylightMeterRadius.LabelBold = false;
            txtAnnualDaylightMeterRadius.LabelChecked = false;
            txtAnnualDaylightMeterRadius.LabelMode = NumericTextboxLabelMode.OnSet;
            txtAnnualDaylightMeterRadius.LabelTextAlign = ContentAlignment.TopLeft;
            txtAnnualDaylightMeterRadius.LabelTooltip = "";
            txtAnnualDaylightMeterRadius.LabelVisible = true;
            txtAnnualDaylightMeterRadius.LabelWidth = 180;
            txtAnnualDaylightMeterRadius.Location = new Point(27, 606);
            txtAnnualDaylightMeterRadius.MaximumValue = 0d;
            txtAnnualDaylightMeterRadius.MinimumSize = new Size(50, 20);
            txtAnnualDaylightMeterRadius.MinimumValue = 0d;
            txtAnnualDaylightMeterRadius.Name = "txtAnnualDaylightMeterRadius";
            txtAnnualDaylightMeterRadius.Parameters = (Dictionary<string, double>)resources.GetObject("txtAnnualDaylightMeterRadius.Parameters");
            txtAnnualDaylightMeterRadius.Precision = 2;
            txtAnnualDaylightMeterRadius.PrecisionMode = DisplayPrecisionMode.FixedDecimals;
            txtAnnualDaylightMeterRadius.ReadOnly = false;
            txtAnnualDaylightMeterRadius.ShowText = true;
            txtAnnualDaylightMeterRadius.Size = new Size(270, 21);
            txtAnnualDaylightMeterRadius.TabIndex = 43;
            txtAnnualDaylightMeterRadius.TextBoxBackColor = SystemColors.Window;
            txtAnnualDaylightMeterRadius.TextOverride = "";
            txtAnnualDaylightMeterRadius.TextOverrideEnabled = false;
            txtAnnualDaylightMeterRadius.UnitsVisible = true;
            txtAnnualDaylightMeterRadius.UnitsWidth = 30;
            txtAnnualDaylightMeterRadius.Value = 0.123456789d;
            txtAnnualDaylightMeterRadius.ValueBold = false;
            txtAnnualDaylightMeterRadius.ValueMode = NumericTextboxValueMode.DisplayValue;
            txtAnnualDaylightMeterRadius.ValueUnits = Valrefen.Core.Units.Meters;
            txtAnnualDaylightMeterRadius.ValueUpdateDelayInterval = 1000;
            txtAnnualDaylightMeterRadius.ValueUpdateMode = ValueUpdateMode.OnChange;
            txtAnnualDaylightMeterRadius.ValueVisible = true;
            txtAnnualDaylightMeterRadius.ValueWidth = 60;
            txtAnnualDaylightMeterRadius.Writeable = true;
            // 
            // FlowLayoutPanel1
            // 
            FlowLayoutPanel1.AutoSize = true;
            FlowLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            FlowLayoutPanel1.Controls.Add(chkEnableDaylighting);
            FlowLayoutPanel1.Controls.Add(chkEnableElectricLight);
            FlowLayoutPanel1.Controls.Add(chkEnableAnnualDaylight);
            FlowLayoutPanel1.Location = new Point(12, 8);
            FlowLayoutPanel1.Name = "FlowLayoutPanel1";
            FlowLayoutPanel1.Size = new Size(484, 44);
            FlowLayoutPanel1.TabIndex = 44;
            // 
            // chkEnableAnnualDaylight
            // 
            chkEnableAnnualDaylight.Appearance = Appearance.Button;
            chkEnableAnnualDaylight.AutoSize = true;
            chkEnableAnnualDaylight.Image = (Image)(resources.GetObject("chkEnableAnnualDaylight.Image"));
            chkEnableAnnualDaylight.ImageAlign = ContentAlignment.MiddleLeft;
            chkEnableAnnualDaylight.Location = new Point(312, 3);
            chkEnableAnnualDaylight.Name = "chkEnableAnnualDaylight";
            chkEnableAnnualDaylight.Size = new Size(169, 38);
            chkEnableAnnualDaylight.TabIndex = 41;
            chkEnableAnnualDaylight.Text = "Enable Annual Simulation";
            chkEnableAnnualDaylight.TextImageRelation = TextImageRelation.ImageBeforeText;
            chkEnableAnnualDaylight.UseVisualStyleBackColor = true;
            chkEnableAnnualDaylight.Visible = false;
            // 
            // DaylightParametersForm
            // 
            AcceptButton = btnOK;
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(790, 638);
            Controls.Add(FlowLayoutPanel1);
            Controls.Add(ValrefenHelpButton1);
            Controls.Add(btnCancel);
            Controls.Add(grpSkyCondition);
            Controls.Add(btnOK);
            Controls.Add(grpDateTime);
            Controls.Add(grpSiteInformation);
            Controls.Add(txtAnnualDaylightMeterRadius);
            FormBorderStyle = FormBorderStyle.Fixed3D;
            Name = "DaylightParametersForm";
            Text = "Daylighting";
            grpSiteInformation.ResumeLayout(false);
            grpSiteInformation.PerformLayout();
            grpDateTime.ResumeLayout(false);
            grpDateTime.PerformLayout();
            grpSkyCondition.ResumeLayout(false);
            grpSkyCondition.PerformLayout();
            pnlPerezSky.ResumeLayout(false);
            pnlPerezSky.PerformLayout();
            pnlGeneralSky.ResumeLayout(false);
            pnlGeneralSky.PerformLayout();
            FlowLayoutPanel1.ResumeLayout(false);
            FlowLayoutPanel1.PerformLayout();
            Load += new EventHandler(DayLightingForm_Load);
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// Controls created in InitializeComponent; internal, so other code in the same assembly
        /// can reach them.
        /// </summary>
        internal Label lblSiteName;
        internal CheckBox chkEnableDaylighting;
        internal CheckBox chkEnableElectricLight;
        internal GroupBox grpSiteInformation;
        internal Button btnSetNorth;
        internal Button btnManageSites;
        internal CheckBox chkApplyDaylightSavingTime;
        internal Label lblTime;
        internal Label lblDate;
        internal GroupBox grpSkyCondition;
        internal RadioButton optGeneralSky;
        internal ValrefenComboBox cbxSite;
        internal ValrefenNumericTextbox txtTrueNorth;
        internal ValrefenComboBox cbxGeneralSkyCondition;
        internal RadioButton optPerezSky;
        internal TextBox txtSiteLongitude;
        internal Label lblSiteLongitude;
        internal TextBox txtSiteLatitude;
        internal Label lblSiteLatitude;
        internal Button btnDefaultSite;
        internal DateTimePicker txtDate;
        internal DateTimePicker txtTime;
        internal Label lblPerezDateTimeRetrieved;
        internal ValrefenComboBox cbxDateTimeRetrieval;
        internal Label lblPerezDateTimeRetrieval;
        internal Button btnClearStation;
        internal Label lblStationName;
        internal TextBox txtStationLongitude;
        internal Button btnManageStations;
        internal Label lblStationLongitude;
        internal TextBox txtStationLatitude;
        internal Label lblStationLatitude;
        internal TextBox txtPerezDateTimeRetrieved;
        internal ValrefenHelpButton ValrefenHelpButton1;
        internal Button btnCancel;
        internal Button btnOK;
        internal Label Label1;
        internal Panel pnlGeneralSky;
        internal Panel pnlPerezSky;
        internal GroupBox grpDateTime;
        internal Label lblDaylightSavingTimeApplied;
        internal DateTimePicker txtDaylightSavingTimeEnd;
        internal DateTimePicker txtDaylightSavingTimeBegin;
        internal ValrefenNumericTextbox txtAzimuthAngle;
        internal ValrefenNumericTextbox txtAltitudeAngle;
        internal Label Label2;
        internal Button btnFindClosestStation;
        internal ValrefenNumericTextbox txtDiffuseHorizontalIlluminance;
        internal ValrefenNumericTextbox txtDewPointTemperature;
        internal ValrefenNumericTextbox txtDirectNormalIlluminance;
        internal ValrefenNumericTextbox txtDiffuseHorizontalIrradiance;
        internal RadioButton optIrradiance;
        internal ValrefenNumericTextbox txtDirectNormalIrradiance;
        internal RadioButton optIlluminance;
        internal Label Label3;
        internal TextBox txtStationName;
        internal ValrefenNumericTextbox txtAnnualDaylightMeterRadius;
        internal FlowLayoutPanel FlowLayoutPanel1;
        internal CheckBox chkEnableAnnualDaylight;
    }
}
