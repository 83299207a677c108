/*
 * Indexes eight correlated color temperatures; each member name carries the kelvin value, while
 * its numeric value is just the index.
 */
namespace Valrefen.Helios
{
    public enum HR_SourceCCT
    {
        CCT_2856 = 0,
        CCT_3000 = 1,
        CCT_3500 = 2,
        CCT_4000 = 3,
        CCT_5000 = 4,
        CCT_5500 = 5,
        CCT_6500 = 6,
        CCT_7500 = 7
    }
}
