namespace Valrefen.Core.TestCore
{
    /// <summary>
    /// A class to determine light loss factor
    /// </summary>
    public class LightLossFactor
    {
    }
}
