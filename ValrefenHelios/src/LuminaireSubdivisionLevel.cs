/*
 * Offers signed subdivision level steps from -16 to +16, each member's value equal to its step,
 * giving 33 members with Zero in the middle.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum LuminaireSubdivisionLevel
    {
        Minus16 = -16,
        Minus15 = -15,
        Minus14 = -14,
        Minus13 = -13,
        Minus12 = -12,
        Minus11 = -11,
        Minus10 = -10,
        Minus9 = -9,
        Minus8 = -8,
        Minus7 = -7,
        Minus6 = -6,
        Minus5 = -5,
        Minus4 = -4,
        Minus3 = -3,
        Minus2 = -2,
        Minus1 = -1,
        /// <summary>
        /// Zero is also the value an uninitialized field of this enum holds.
        /// </summary>
        Zero = 0,
        Plus1 = 1,
        Plus2 = 2,
        Plus3 = 3,
        Plus4 = 4,
        Plus5 = 5,
        Plus6 = 6,
        Plus7 = 7,
        Plus8 = 8,
        Plus9 = 9,
        Plus10 = 10,
        Plus11 = 11,
        Plus12 = 12,
        Plus13 = 13,
        Plus14 = 14,
        Plus15 = 15,
        Plus16 = 16
    }
}
