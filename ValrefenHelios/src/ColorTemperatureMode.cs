/*
 * Selects how color temperature is chosen: automatic, default or custom.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum ColorTemperatureMode
    {
        Automatic = 0,
        Default = 1,
        Custom = 2
    }
}
