using System.Runtime.Versioning;

namespace Valrefen.Revit;

/// <summary>
/// Provides identifiers for analysis display styles.
/// </summary>
[SupportedOSPlatform("windows")]
public sealed class AnalysisDisplayInfo
{
    /// <summary>
    /// Initializes a new instance of the <see cref="AnalysisDisplayInfo"/> class.
    /// </summary>
    private AnalysisDisplayInfo()
    {
    }

    /// <summary>
    /// Gets the name of the Analysis Display Style assembled from the current product's name and major version.
    /// </summary>
    public static string AnalysisDisplayStyleName
        => ApplicationData.ProductNameMajorVersion;

    /// <summary>
    /// Gets the name of the Colored Surface Analysis Display style assembled from the standard Analysis Display style name.
    /// </summary>
    public static string ColoredSurfaceAnalysisDisplayStyleName
        => AnalysisDisplayStyleName + " Colored Surfaces";
}
