/*
 * Picks the atmospheric effect: none, fog or haze.
 */
namespace Valrefen.Helios
{
    public enum HR_FogType
    {
        NoFog = 0,
        Fog = 1,
        Haze = 2
    }
}
