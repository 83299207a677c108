/*
 * Enumerates adaptive subdivision levels, each member's value equal to its level number, with
 * 32767 and int.MaxValue as two steps beyond 20.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum AdaptiveSubdivisionLevel
    {
        Level1 = 1,
        Level2 = 2,
        Level3 = 3,
        Level4 = 4,
        Level5 = 5,
        Level6 = 6,
        Level7 = 7,
        Level8 = 8,
        Level9 = 9,
        Level10 = 10,
        Level11 = 11,
        Level12 = 12,
        Level13 = 13,
        Level14 = 14,
        Level15 = 15,
        Level16 = 16,
        Level17 = 17,
        Level18 = 18,
        Level19 = 19,
        Level20 = 20,
        Level32767 = 32767,
        /// <summary>
        /// Maximum takes int.MaxValue, the largest value this int-backed enum can hold.
        /// </summary>
        Maximum = int.MaxValue
    }
}
