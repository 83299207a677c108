/*
 * Holds the daylight and sky settings of a calculation as bindable properties: each setter goes
 * through SetProperty and then raises change notices for the derived properties that read the
 * value it stores. The specified date and the daylight saving window decide the standard time the
 * sky is calculated for, and the sky type picks between a general sky condition and the Perez sky.
 * Changes to the Perez station, the date, the sky type or the retrieval mode raise
 * UpdatePerezSkyData so a handler can fetch a new weather record, unless Initializing is set. Sky
 * dome and sun values are set from outside, and several of them are not serialized; deserializing
 * reapplies the constructor's defaults first.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;
using Valrefen.Core;
using Valrefen.WeatherData;

namespace Valrefen.Helios
{
    /// <summary>
    /// Daylight settings of a calculation: the site, the date and time, the sky (a general CIE sky
    /// or a Perez all-weather sky from a weather station) and annual daylight. The engine takes
    /// them through HeliosStandalone.SetDaylightParameters and reports the sun and sky back.
    /// </summary>
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class DaylightParameters : NotifyPropertyChangedBase
    {
        /// <summary>
        /// Raised when the Perez sky needs its weather record again: the station or the date
        /// changed.
        /// </summary>
        public event EventHandler UpdatePerezSkyData;

        public DaylightParameters()
        {
            // Fields are set directly rather than through the setters, so no change notices or
            // UpdatePerezSkyData events fire while the object is being built.
            Initialize();
        }

        private void Initialize()
        {
            _Site = new WeatherSite();
            _PerezWeatherStation = new WeatherStation();
            // Defaults to midday on a fixed day of the current year.
            _SpecifiedDateTime = new DateTime(DateTime.Today.Year, 6, 21, 12, 0, 0);
            // The daylight saving window defaults to fixed days of the current year;
            // DaylightSavingTime reads only their day of year.
            _DaylightSavingTimeBegin = new DateTime(DateTime.Today.Year, 3, 8);
            _DaylightSavingTimeEnd = new DateTime(DateTime.Today.Year, 11, 1);
            _ElectricEnabled = true;
            _SkyType = SkyConditionType.General;
            _GeneralSkyCondition = HR_DaylightSkyCondition.Clear;
            _PerezDateTimeRetrievalMode = WeatherDataMatchFlag.Closest;
            _AnnualDaylightMeterRadius = 0.5;
            _SkyDomeRadiusFactor = 10;
            _SkyDomeCenter = Vector3.Origin;
            _SkylightColorEnabled = true;
        }

        /// <summary>
        /// Initialize never sets this flag. While it is set, the station, date, sky type and
        /// retrieval mode setters skip UpdatePerezSkyData, but they still raise their
        /// property-change notices.
        /// </summary>
        [Browsable(false)]
        public bool Initializing { get; set; }

        private bool _DaylightEnabled;
        [DataMember] public bool DaylightEnabled { get => _DaylightEnabled; set => SetProperty(ref _DaylightEnabled, value); }

        private bool _ElectricEnabled;
        [DataMember] public bool ElectricEnabled { get => _ElectricEnabled; set => SetProperty(ref _ElectricEnabled, value); }

        private bool _AnnualDaylightEnabled;
        [DataMember]
        public bool AnnualDaylightEnabled
        {
            get => _AnnualDaylightEnabled;
            set
            {
                // AnnualDaylightDisabled is derived from this flag, so it needs its own notice.
                // Setting the flag true forces PerezSky, which goes through SkyType and may raise
                // UpdatePerezSkyData. Clearing the flag leaves the sky type as it is.
                if (SetProperty(ref _AnnualDaylightEnabled, value))
                {
                    OnPropertyChanged(nameof(AnnualDaylightDisabled));
                    // Annual daylight runs on the station's weather, so it takes the Perez sky.
                    if (value) PerezSky = true;
                }
            }
        }

        public bool AnnualDaylightDisabled => !AnnualDaylightEnabled;

        private bool _AnnualDaylightMeterLayersEnabled;
        [DataMember] public bool AnnualDaylightMeterLayersEnabled { get => _AnnualDaylightMeterLayersEnabled; set => SetProperty(ref _AnnualDaylightMeterLayersEnabled, value); }

        private bool _AnnualDaylightMeterFixedSize;
        [DataMember] public bool AnnualDaylightMeterFixedSize { get => _AnnualDaylightMeterFixedSize; set => SetProperty(ref _AnnualDaylightMeterFixedSize, value); }

        private double _AnnualDaylightMeterRadius;
        [DataMember] public double AnnualDaylightMeterRadius { get => _AnnualDaylightMeterRadius; set => SetProperty(ref _AnnualDaylightMeterRadius, value); }

        // Site and time

        private WeatherSite _Site;
        [DataMember] public WeatherSite Site { get => _Site; set => SetProperty(ref _Site, value); }

        private WeatherStation _PerezWeatherStation;
        [DataMember]
        public WeatherStation PerezWeatherStation
        {
            get => _PerezWeatherStation;
            set
            {
                // Unlike the other triggers, a station change raises UpdatePerezSkyData even while
                // the general sky is selected.
                if (SetProperty(ref _PerezWeatherStation, value) && !Initializing)
                    UpdatePerezSkyData?.Invoke(this, EventArgs.Empty);
            }
        }

        private double _CompassNorth;
        [DataMember] public double CompassNorth { get => _CompassNorth; set => SetProperty(ref _CompassNorth, value); }

        private double _TimeZone;
        /// <summary>
        /// Hours from UTC, east positive.
        /// </summary>
        [DataMember] public double TimeZone { get => _TimeZone; set => SetProperty(ref _TimeZone, value); }

        private DateTime _SpecifiedDateTime;
        [DataMember]
        public DateTime SpecifiedDateTime
        {
            get => _SpecifiedDateTime;
            set
            {
                // Returning early on an unchanged value keeps the DaylightSavingTime notice and
                // the Perez refresh from firing when nothing changed.
                if (!SetProperty(ref _SpecifiedDateTime, value)) return;
                OnPropertyChanged(nameof(DaylightSavingTime));
                if (PerezSky && !Initializing)
                    UpdatePerezSkyData?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// The standard time the sky is calculated for: the specified time, an hour earlier while
        /// daylight saving time applies.
        /// </summary>
        public DateTime CalculationDateTime => DaylightSavingTime ? SpecifiedDateTime.AddHours(-1) : SpecifiedDateTime;

        /// <summary>
        /// Day of the year, 1 to 366; the time of day is kept.
        /// </summary>
        public int OrdinalDate
        {
            get => SpecifiedDateTime.DayOfYear;
            set
            {
                // Out-of-range days are ignored. Days are counted from the first day of the year,
                // so the date depends on the year. Day 60 is 29 February in a leap year and 1
                // March otherwise. Day 366 in a non-leap year rolls into the first day of the next
                // year.
                if (value >= 1 && value <= 366)
                    SpecifiedDateTime = new DateTime(SpecifiedDateTime.Year, 1, 1).AddDays(value - 1) + SpecifiedDateTime.TimeOfDay;
            }
        }

        public int Hour
        {
            get => SpecifiedDateTime.Hour;
            // The time is rebuilt from the date, the new hour and the old minute, so seconds are
            // dropped. For example, 12:30:45 with Hour set to 9 becomes 09:30:00. Values outside 0
            // to 23 are ignored.
            set { if (value >= 0 && value < 24) SpecifiedDateTime = SpecifiedDateTime.Date.AddHours(value).AddMinutes(SpecifiedDateTime.Minute); }
        }

        public int Minute
        {
            get => SpecifiedDateTime.Minute;
            // This setter also drops seconds, and values outside 0 to 59 are ignored.
            set { if (value >= 0 && value < 60) SpecifiedDateTime = SpecifiedDateTime.Date.AddHours(SpecifiedDateTime.Hour).AddMinutes(value); }
        }

        private bool _DaylightSavingTimeEnabled;
        [DataMember]
        public bool DaylightSavingTimeEnabled
        {
            get => _DaylightSavingTimeEnabled;
            // DaylightSavingTime is derived from the enable flag and the window days, so each of
            // their setters notifies it.
            set { if (SetProperty(ref _DaylightSavingTimeEnabled, value)) OnPropertyChanged(nameof(DaylightSavingTime)); }
        }

        private DateTime _DaylightSavingTimeBegin;
        [DataMember]
        public DateTime DaylightSavingTimeBegin
        {
            get => _DaylightSavingTimeBegin;
            set { if (SetProperty(ref _DaylightSavingTimeBegin, value)) OnPropertyChanged(nameof(DaylightSavingTime)); }
        }

        private DateTime _DaylightSavingTimeEnd;
        [DataMember]
        public DateTime DaylightSavingTimeEnd
        {
            get => _DaylightSavingTimeEnd;
            set { if (SetProperty(ref _DaylightSavingTimeEnd, value)) OnPropertyChanged(nameof(DaylightSavingTime)); }
        }

        /// <summary>
        /// Whether daylight saving time applies on the specified day: enabled and the day falls
        /// between the begin and end days (their years are ignored).
        /// </summary>
        public bool DaylightSavingTime
        {
            get
            {
                if (!DaylightSavingTimeEnabled) return false;
                // Only days of the year are compared, so the window repeats every year whatever
                // years the begin and end dates carry.
                int day = SpecifiedDateTime.DayOfYear, begin = DaylightSavingTimeBegin.DayOfYear, end = DaylightSavingTimeEnd.DayOfYear;
                // The end day itself falls outside the window. When begin comes after end, the
                // window wraps around the end of the year: with begin 300 and end 90, days 350 and
                // 10 apply but day 200 does not. When begin equals end, the window is empty.
                return begin <= end ? day >= begin && day < end : day >= begin || day < end;
            }
        }

        // Sky

        private SkyConditionType _SkyType;
        [DataMember]
        public SkyConditionType SkyType
        {
            get => _SkyType;
            set
            {
                // GeneralSky and PerezSky both read SkyType, so both get notices. The refresh
                // fires only when the new type is the Perez sky.
                if (!SetProperty(ref _SkyType, value)) return;
                OnPropertyChanged(nameof(GeneralSky));
                OnPropertyChanged(nameof(PerezSky));
                if (PerezSky && !Initializing)
                    UpdatePerezSkyData?.Invoke(this, EventArgs.Empty);
            }
        }

        public bool GeneralSky
        {
            get => SkyType == SkyConditionType.General;
            // Assigning false does nothing. Only setting a choice true moves SkyType, so
            // GeneralSky and PerezSky act as a pair of exclusive options.
            set { if (value) SkyType = SkyConditionType.General; }
        }

        public bool PerezSky
        {
            get => SkyType == SkyConditionType.PerezAllWeather;
            // As with GeneralSky, false is ignored.
            set { if (value) SkyType = SkyConditionType.PerezAllWeather; }
        }

        private HR_DaylightSkyCondition _GeneralSkyCondition;
        [DataMember] public HR_DaylightSkyCondition GeneralSkyCondition { get => _GeneralSkyCondition; set => SetProperty(ref _GeneralSkyCondition, value); }

        /// <summary>
        /// The sky the engine calculates: the Perez all-weather sky or the chosen general sky.
        /// </summary>
        public HR_DaylightSkyCondition CalculateSkyCondition
        {
            // For the Perez sky this reads PerezAllWeather, while GeneralSkyCondition keeps its
            // own value. Switching back to the general sky therefore restores the earlier
            // condition.
            get => PerezSky ? HR_DaylightSkyCondition.PerezAllWeather : GeneralSkyCondition;
            set
            {
                // Choosing PerezAllWeather leaves GeneralSkyCondition untouched. Any other value
                // is stored first and then the general sky is selected, so the condition's notice
                // comes before the sky type's.
                if (value == HR_DaylightSkyCondition.PerezAllWeather)
                {
                    PerezSky = true;
                }
                else
                {
                    GeneralSkyCondition = value;
                    GeneralSky = true;
                }
            }
        }

        private bool _PerezIlluminance;
        [DataMember]
        public bool PerezIlluminance
        {
            get => _PerezIlluminance;
            set { if (SetProperty(ref _PerezIlluminance, value)) OnPropertyChanged(nameof(PerezIrradiance)); }
        }

        public bool PerezIrradiance
        {
            // Both properties share the single stored illuminance flag; setting either one stores
            // the opposite of the other.
            get => !PerezIlluminance;
            set => PerezIlluminance = !value;
        }

        public bool PerezCalculateBasedOnIlluminanceData => PerezIlluminance;

        private double _PerezDiffuseHorizontalIrradiance;
        [DataMember] public double PerezDiffuseHorizontalIrradiance { get => _PerezDiffuseHorizontalIrradiance; set => SetProperty(ref _PerezDiffuseHorizontalIrradiance, value); }

        private double _PerezDirectNormalIrradiance;
        [DataMember] public double PerezDirectNormalIrradiance { get => _PerezDirectNormalIrradiance; set => SetProperty(ref _PerezDirectNormalIrradiance, value); }

        private double _PerezDiffuseHorizontalIlluminance;
        [DataMember] public double PerezDiffuseHorizontalIlluminance { get => _PerezDiffuseHorizontalIlluminance; set => SetProperty(ref _PerezDiffuseHorizontalIlluminance, value); }

        private double _PerezDirectNormalIlluminance;
        [DataMember] public double PerezDirectNormalIlluminance { get => _PerezDirectNormalIlluminance; set => SetProperty(ref _PerezDirectNormalIlluminance, value); }

        /// <summary>
        /// The Perez sky's inputs in the kind of data chosen: illuminance or irradiance.
        /// </summary>
        public double PerezDiffuseHorizontal => PerezIlluminance ? PerezDiffuseHorizontalIlluminance : PerezDiffuseHorizontalIrradiance;
        /// <summary>
        /// Like the diffuse value above, the direct normal value follows PerezIlluminance:
        /// illuminance when it is set, irradiance otherwise.
        /// </summary>
        public double PerezDirectNormal => PerezIlluminance ? PerezDirectNormalIlluminance : PerezDirectNormalIrradiance;

        private double _PerezDewpointTemperature;
        [DataMember] public double PerezDewpointTemperature { get => _PerezDewpointTemperature; set => SetProperty(ref _PerezDewpointTemperature, value); }

        private bool _PerezIrradianceDataIsValid;
        [DataMember]
        public bool PerezIrradianceDataIsValid
        {
            get => _PerezIrradianceDataIsValid;
            // The irradiance text override depends on this flag, so it is notified on every
            // change; the illuminance flag below does the same for its own override.
            set { if (SetProperty(ref _PerezIrradianceDataIsValid, value)) OnPropertyChanged(nameof(PerezIrradianceTextOverride)); }
        }

        private bool _PerezIlluminanceDataIsValid;
        [DataMember]
        public bool PerezIlluminanceDataIsValid
        {
            get => _PerezIlluminanceDataIsValid;
            set { if (SetProperty(ref _PerezIlluminanceDataIsValid, value)) OnPropertyChanged(nameof(PerezIlluminanceTextOverride)); }
        }

        /// <summary>
        /// Weather-station data is read from the station, not typed in.
        /// </summary>
        public bool PerezDataReadOnly => true;

        private WeatherDataMatchFlag _PerezDateTimeRetrievalMode;
        [DataMember]
        public WeatherDataMatchFlag PerezDateTimeRetrievalMode
        {
            get => _PerezDateTimeRetrievalMode;
            set
            {
                // A retrieval mode change asks for a new record only while the Perez sky is
                // selected; with the general sky the new mode is just stored.
                if (SetProperty(ref _PerezDateTimeRetrievalMode, value) && PerezSky && !Initializing)
                    UpdatePerezSkyData?.Invoke(this, EventArgs.Empty);
            }
        }

        private DateTime _PerezDateTimeRetrieved;
        [DataMember]
        public DateTime PerezDateTimeRetrieved
        {
            get => _PerezDateTimeRetrieved;
            set
            {
                // The retrieved time drives the displayed text, its color and the dew point
                // override, so all three are notified again.
                if (!SetProperty(ref _PerezDateTimeRetrieved, value)) return;
                OnPropertyChanged(nameof(PerezDateTimeRetrievedText));
                OnPropertyChanged(nameof(PerezDateTimeRetrievedTextColor));
                OnPropertyChanged(nameof(PerezDewPointTemperatureTextOverride));
            }
        }

        /// <summary>
        /// The default DateTime means that no record has been retrieved; the text, its color and
        /// the dew point override all check for it.
        /// </summary>
        private bool PerezDateTimeRetrievedIsValid => PerezDateTimeRetrieved != default;

        public string PerezDateTimeRetrievedText => PerezDateTimeRetrievedIsValid ? PerezDateTimeRetrieved.ToString("g") : "No data";

        /// <summary>
        /// A record from another time than the one asked for shows in red.
        /// </summary>
        public Color PerezDateTimeRetrievedTextColor => PerezDateTimeRetrievedIsValid && PerezDateTimeRetrieved == CalculationDateTime ? SystemColors.WindowText : Color.Red;

        /// <summary>
        /// The override is null when the data is valid and the text N/A when it is not.
        /// </summary>
        public string PerezIrradianceTextOverride => PerezIrradianceDataIsValid ? null : "N/A";
        public string PerezIlluminanceTextOverride => PerezIlluminanceDataIsValid ? null : "N/A";
        public string PerezDewPointTemperatureTextOverride => PerezDateTimeRetrievedIsValid ? null : "N/A";

        private double _MeasuredZenithLuminance;
        [DataMember] public double MeasuredZenithLuminance { get => _MeasuredZenithLuminance; set => SetProperty(ref _MeasuredZenithLuminance, value); }

        private double _SkyZenithLuminance;
        /// <summary>
        /// Unlike MeasuredZenithLuminance, this value is not a data member, so it is not saved with
        /// the settings.
        /// </summary>
        public double SkyZenithLuminance { get => _SkyZenithLuminance; set => SetProperty(ref _SkyZenithLuminance, value); }

        private bool _SkylightColorEnabled;
        [DataMember] public bool SkylightColorEnabled { get => _SkylightColorEnabled; set => SetProperty(ref _SkylightColorEnabled, value); }

        private bool _FastApproximateSkylightEnabled;
        [DataMember] public bool FastApproximateSkylightEnabled { get => _FastApproximateSkylightEnabled; set => SetProperty(ref _FastApproximateSkylightEnabled, value); }

        private HR_Units _Units;
        [DataMember] public HR_Units Units { get => _Units; set => SetProperty(ref _Units, value); }

        // Sky dome and sun, as the engine reports them

        private Vector3 _SkyDomeCenter;
        /// <summary>
        /// The dome center and radius are not serialized. They start at the origin and zero until
        /// they are set.
        /// </summary>
        public Vector3 SkyDomeCenter { get => _SkyDomeCenter; set => SetProperty(ref _SkyDomeCenter, value); }

        private double _SkyDomeRadius;
        public double SkyDomeRadius { get => _SkyDomeRadius; set => SetProperty(ref _SkyDomeRadius, value); }

        private double _SkyDomeRadiusFactor;
        /// <summary>
        /// The sky dome's radius in environment extents.
        /// </summary>
        [DataMember] public double SkyDomeRadiusFactor { get => _SkyDomeRadiusFactor; set => SetProperty(ref _SkyDomeRadiusFactor, value); }

        /// <summary>
        /// The box covers only the upper half of the dome. It spans the radius either way in x and
        /// y, but in z it runs from the center up by the radius. For example, center (0,0,0) with
        /// radius 10 gives corners (-10,-10,0) and (10,10,10).
        /// </summary>
        public AxisAlignedBoundingBox3 SkyDomeBoundingBox
            => new AxisAlignedBoundingBox3(SkyDomeCenter - new Vector3(SkyDomeRadius, SkyDomeRadius, 0), SkyDomeCenter + new Vector3(SkyDomeRadius, SkyDomeRadius, SkyDomeRadius));

        private double _SolarAltitudeAngle;
        [DataMember] public double SolarAltitudeAngle { get => _SolarAltitudeAngle; set => SetProperty(ref _SolarAltitudeAngle, value); }

        private double _SolarAzimuthAngle;
        [DataMember] public double SolarAzimuthAngle { get => _SolarAzimuthAngle; set => SetProperty(ref _SolarAzimuthAngle, value); }

        private bool _SolarDiscAboveHorizon;
        public bool SolarDiscAboveHorizon { get => _SolarDiscAboveHorizon; set => SetProperty(ref _SolarDiscAboveHorizon, value); }

        /// <summary>The site a daylight result was calculated for, as stamped on calculation points.</summary>
        public string DaylightingSiteStamp => Site == null ? null : $"{Site.Name} ({Site.LatitudeText}, {Site.LongitudeText})";

        /// <summary>The date, time and sky a daylight result was calculated for, as stamped on calculation points.</summary>
        public string DaylightingConditionStamp => $"{SpecifiedDateTime:g}, {CalculateSkyCondition}";

        public override string ToString() => "";

        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            // The data contract serializer does not run the constructor, so the defaults are
            // reapplied here before the stored members are read. Members missing from the data
            // keep these defaults.
            Initialize();
        }
    }
}
