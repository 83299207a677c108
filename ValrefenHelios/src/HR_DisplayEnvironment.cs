/*
 * Chooses which environment is displayed: interior, exterior or composite.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum HR_DisplayEnvironment
    {
        Interior = 0,
        Exterior = 1,
        Composite = 2
    }
}
