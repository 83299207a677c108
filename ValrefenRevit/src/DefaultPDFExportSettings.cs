using Autodesk.Revit.DB;

namespace Valrefen.Revit;

/// <summary>
/// The paper the results PDF is printed on unless the user picks another.
/// </summary>
public static class DefaultPDFExportSettings
{
    public static ExportPaperFormat PaperFormat => System.Globalization.RegionInfo.CurrentRegion.IsMetric ? ExportPaperFormat.A3 : ExportPaperFormat.Tabloid;
}
