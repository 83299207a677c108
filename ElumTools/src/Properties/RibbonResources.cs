namespace ElumTools.Properties;

/// <summary>
/// Ribbon texts and tooltips looked up by their English text; a missing entry leaves the caller's fallback.
/// </summary>
internal static class RibbonResources
{
    private static System.Resources.ResourceManager resourceMan;
    internal static System.Resources.ResourceManager ResourceManager => resourceMan ??= new("ElumTools.Properties.RibbonResources", typeof(RibbonResources).Assembly);
}
