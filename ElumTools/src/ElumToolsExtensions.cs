/*
 * Extension methods on a Revit document that remove product-owned calc point families and analysis
 * display styles, and that run the document validator. Both deletions go through
 * RevitTransactionWrapper, so each runs inside one named transaction. The two validation entry
 * points build a fresh ElumToolsDocumentValidator on every call and differ only in the flag passed
 * to Validate.
 */
#nullable disable
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;
using Valrefen.Revit;

namespace ElumTools;

#nullable enable

[SupportedOSPlatform("windows")]
internal static class ElumToolsExtensions
{
    public static void DeleteCalcPointsFamilies(this Document doc)
    {
        RevitTransactionWrapper.InvokeTransaction(
            doc,
            () => doc.DeleteCalcPointsFamiliesInternal(),
            $"Delete all {ApplicationData.ProductNameId} calc points families, type, and instances."
        );
    }

    public static void DeleteAnalysisDisplayStyles(this Document doc)
    {
        using FilteredElementCollector collector = new FilteredElementCollector(doc);
        collector.OfCategory(BuiltInCategory.OST_AnalysisDisplayStyle);
        // Only styles whose name begins with the product name id are picked, and they are read
        // before the transaction opens; when nothing matches, the transaction still runs with an
        // empty id list.
        List<Element> elementsToDelete = collector
            .Where(q => q.Name.StartsWith(ApplicationData.ProductNameId))
            .ToList();
        List<ElementId> elementIds = elementsToDelete.Select(q => q.Id).ToList();

        ICollection<ElementId> deleted = RevitTransactionWrapper.InvokeTransaction(
            doc,
            () => doc.SafeDelete(elementIds),
            $"Delete all {ApplicationData.ProductNameId} analysis display styles."
        );
    }

    public static RevitExtensions.ElumToolsDocumentValidation ElumToolsValidateDocument(
        this Document doc
    )
    {
        ElumToolsDocumentValidator validator = new ElumToolsDocumentValidator(doc);
        return validator.Validate(false);
    }

    public static RevitExtensions.ElumToolsDocumentValidation ElumToolsReinitializeDocument(
        this Document doc
    )
    {
        ElumToolsDocumentValidator validator = new ElumToolsDocumentValidator(doc);
        return validator.Validate(true);
    }
}
