using Valrefen.Core;
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum HR_DaylightSkyCondition
    {
        /// <summary>No sky condition set</summary>
        NotApplicable = -1,
        /// <summary>Daylight Kit Clear Sky</summary>
        Clear = 0,
        /// <summary>Daylight Kit Intermediate Sky</summary>
        PartlyCloudy = 1,
        /// <summary>Daylight Kit Overcast Sky</summary>
        Overcast = 2,
        /// <summary>Daylight Kit Perez All Weather Sky</summary>
        PerezAllWeather = 3,
        /// <summary>Daylight Kit CIE General Sky Clear Turbidity=2 Azimuth=0</summary>
        CieGeneralSky01 = 101,
        /// <summary>Daylight Kit CIE General Sky Partly Cloudy Turbidity=4 Azimuth=0</summary>
        CieGeneralSky02 = 102,
        /// <summary>Daylight Kit CIE General Sky Overcast Turbidity=4 Azimuth=0</summary>
        CieGeneralSky03 = 103,
        /// <summary>Daylight Kit CIE General Sky Clear Turbidity=4 Azimuth=90</summary>
        CieGeneralSky04 = 104,
        /// <summary>Daylight Kit CIE General Sky Partly Cloudy Turbidity=4 Azimuth=90</summary>
        CieGeneralSky05 = 105,
        /// <summary>Daylight Kit CIE General Sky Overcast Turbidity=4 Azimuth=90</summary>
        CieGeneralSky06 = 106,
        /// <summary>Daylight Kit CIE General Sky Clear Turbidity=4 Azimuth=180</summary>
        CieGeneralSky07 = 107,
        /// <summary>Daylight Kit CIE General Sky Partly Cloudy Turbidity=4 Azimuth=180</summary>
        CieGeneralSky08 = 108,
        /// <summary>Daylight Kit CIE General Sky Overcast Turbidity=4 Azimuth=180</summary>
        CieGeneralSky09 = 109,
        /// <summary>Daylight Kit CIE General Sky Clear Turbidity=4 Azimuth=270</summary>
        CieGeneralSky10 = 110,
        /// <summary>Daylight Kit CIE General Sky Parly Cloudy Turbidity=4 Azimuth=270</summary>
        CieGeneralSky11 = 111,
        /// <summary>Daylight Kit CIE General Sky Overcast Turbidity=4 Azimuth=270</summary>
        CieGeneralSky12 = 112,
        /// <summary>deprecated: Daylight Kit CIE General Sky Clear Turbidity=4 Azimuth=0 Solstace June</summary>
        CieGeneralSky13 = 113,
        /// <summary>deprecated: Daylight Kit CIE General Sky Clear Turbidity=4 Azimuth=0 Equinox</summary>
        CieGeneralSky14 = 114,
        /// <summary>deprecated: Daylight Kit CIE General Sky Clear Turbidity=4 Azimuth=0 Solstace Soltice</summary>
        CieGeneralSky15 = 115,
        [Obsolete]
        [IgnoreDataMember]
        [Browsable(false)]
        ClearSky = 0
    }
}
