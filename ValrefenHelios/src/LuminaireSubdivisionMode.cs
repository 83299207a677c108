/*
 * Sets whether luminaire subdivision follows each luminaire or is enabled or disabled.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum LuminaireSubdivisionMode
    {
        ByLuminaire = 0,
        Enabled = 1,
        Disabled = 2
    }
}
