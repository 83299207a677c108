namespace Valrefen.Helios
{
    public enum LuminaireLayoutAssistantCriterionType
    {
        None = 0,
        Illumination = 1,
        LuminaireCount = 2,
        LightingPowerDensity = 3
    }
}
