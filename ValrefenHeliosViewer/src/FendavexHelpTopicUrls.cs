/*
 * Holds help-page addresses as static strings. Each one is a topic path appended to a base built
 * from the major and minor numbers of AssemblyData.FileVersion, so the links follow the running
 * build's version. The private constructor stops the class from being instantiated; callers only
 * read its fields.
 */
namespace Valrefen.HeliosViewer;

internal sealed class FendavexHelpTopicUrls
{
    private FendavexHelpTopicUrls() { }

    /// <summary>
    /// Computed once when the type initializes. For example, a file version 3.2.x.y gives a base
    /// ending in /Help/3.2, and the build and revision numbers never affect it.
    /// </summary>
    private static readonly string BaseUrl = $"www.fendavex.com/Help/{AssemblyData.FileVersion.Major}.{AssemblyData.FileVersion.Minor}";

    internal static readonly string Main = $"{BaseUrl}/Main";
    internal static readonly string CalculationViewer = $"{BaseUrl}/CalculationViewer";
    internal static readonly string CalculationSettings = $"{BaseUrl}/CalculationSettings";
    internal static readonly string CalculationSummary = $"{BaseUrl}/CalculationSummary";
    internal static readonly string DaylightParameters = $"{BaseUrl}/DaylightParameters";
    internal static readonly string WeatherStation = $"{BaseUrl}/WeatherStation";
    internal static readonly string WeatherSite = $"{BaseUrl}/WeatherSite";
    internal static readonly string RaytraceViewer = $"{BaseUrl}/RaytraceViewer";
    internal static readonly string RaytraceSettings = $"{BaseUrl}/RaytraceSettings";
    internal static readonly string ContourSettings = $"{BaseUrl}/ContourSettings";
    internal static readonly string ViewDisplaySettings = $"{BaseUrl}/ViewDisplaySettings";
    internal static readonly string ViewSettings = $"{BaseUrl}/ViewSettings";
    internal static readonly string CalcPointsViewSettings = $"{BaseUrl}/CalcPointsViewSettings";
    internal static readonly string CalcPointsResultsSettings = $"{BaseUrl}/CalcPointsResultsSettings";
    internal static readonly string CalcPointsPreview = $"{BaseUrl}/CalcPointsPreview";
    internal static readonly string ReportSettings = $"{BaseUrl}/ReportSettings";
    internal static readonly string ImportSettings = $"{BaseUrl}/ImportSettings";
}
