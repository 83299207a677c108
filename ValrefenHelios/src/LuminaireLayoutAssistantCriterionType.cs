namespace Valrefen.Helios
{
    public enum LuminaireLayoutAssistantCriterionType
    {
        None = 0,
        Illumination = 1,
        // The name the viewer uses for the illumination criterion.
        Primary = Illumination,
        LuminaireCount = 2,
        LightingPowerDensity = 3
    }
}
