using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Analysis;
using Autodesk.Revit.UI;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

/// <summary>
/// The annotation families that draw calculation results as markers and value labels in views
/// (for PDF export): found in the document, or loaded from the families folder.
/// </summary>
[SupportedOSPlatform("windows")]
public class VisualizationFamilyHandler
{
    const string RelativeFolderPath = "Revit\\Families\\Visualization";

    readonly Document doc;

    public VisualizationFamilyHandler(Document doc)
    {
        this.doc = doc;
    }

    static string PointFamilyName(AnalysisDisplayStyleMarkerType markerType) => $"{ApplicationData.ProductNameId} Result {markerType}";

    static string ValueFamilyName => $"{ApplicationData.ProductNameId} Result Value";

    public static FamilySymbol GetPointFamilySymbol(Document document, AnalysisDisplayStyleMarkerType markerType) => GetOrLoadSymbol(document, PointFamilyName(markerType));

    public static FamilySymbol GetValueFamilySymbol(Document document) => GetOrLoadSymbol(document, ValueFamilyName);

    static FamilySymbol GetOrLoadSymbol(Document document, string familyName)
    {
        var symbol = FindSymbol(document, familyName);
        if (symbol == null)
        {
            var path = Path.Combine(Path.GetDirectoryName(AssemblyData.Location), RelativeFolderPath, familyName + ".rfa");
            if (File.Exists(path) && document.LoadFamily(path, out _)) symbol = FindSymbol(document, familyName);
        }
        if (symbol != null && !symbol.IsActive) symbol.Activate();
        return symbol;
    }

    static FamilySymbol FindSymbol(Document document, string familyName)
    {
        using var collector = new FilteredElementCollector(document);
        return collector.OfClass(typeof(FamilySymbol)).Cast<FamilySymbol>().FirstOrDefault(s => s.FamilyName == familyName);
    }

    /// <summary>
    /// Gives the value labels the text type, so they print like the analysis display's text.
    /// </summary>
    public Result ModifyResultValueFamily(ElementId textTypeId)
    {
        if (textTypeId == null || textTypeId == ElementId.InvalidElementId) return Result.Failed;
        var symbol = GetValueFamilySymbol(doc);
        var parameter = symbol?.LookupParameter("Text Type");
        if (parameter == null || parameter.IsReadOnly) return Result.Failed;
        return doc.InvokeTransaction(() => parameter.Set(textTypeId), "Set result value text type", "Could not set result value text type")
            ? Result.Succeeded
            : Result.Failed;
    }
}
