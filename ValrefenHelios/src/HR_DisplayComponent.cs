using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum HR_DisplayComponent
    {
        /// <summary>The display represents the total illuminance (composite) of all the reflected (Interreflected) and incident (Direct) light.</summary>
        Composite = 0,
        /// <summary>The display represents the illuminance due to light that has reflected off the interior surfaces in the closed space.</summary>
        Interreflected = 1,
        /// <summary>The display represents the illuminance due to incident electric or daylight incident upon the calculation point.</summary>
        Direct = 2,
        /// <summary>The display represents the daylight coefficient of the calculation point.</summary>
        DaylightCoefficient = 3,
        /// <summary>The display represents the diffuse illuminance upon the calculation point.</summary>
        DiffuseIlluminance = 4,
        /// <summary>The display represents the luminance of the calculation point.</summary>
        Luminance = 5
    }
}
