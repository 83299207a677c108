/*
 * Preset accuracy levels use the values 99, 95 and 90, while Custom is -1.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum LightAbsorbedAccuracy
    {
        High = 99,
        Medium = 95,
        Low = 90,
        Custom = -1
    }
}
