/*
 * Lists adaptive subdivision settings, from Disabled at zero up to Custom, with
 * EnumLocalizationConverter as the type converter.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum AdaptiveSubdivisionStatus
    {
        Disabled = 0,
        Standard = 1,
        High = 2,
        Custom = 3
    }
}
