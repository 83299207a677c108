/*
 * Chooses between the general sky model and the Perez all-weather model.
 */
namespace Valrefen.Helios
{
    public enum SkyConditionType
    {
        General = 0,
        PerezAllWeather = 1
    }
}
