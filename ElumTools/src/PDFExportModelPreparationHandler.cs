/*
 * Temporarily swaps the text types used by analysis display styles for resized copies before a PDF
 * export, and can put the originals back afterwards. PepareFamilies copies each style's text type,
 * points the display style at the copy and records both ids in the two instance collections.
 * ResetRevitFamilies reads those same collections to restore and delete, so it must run on the
 * same instance after PepareFamilies. The value family is then updated through
 * VisualizationFamilyHandler with one original text type id.
 */
#nullable disable
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Analysis;
using Autodesk.Revit.UI;
using System;
using System.Collections.Generic;
using Valrefen.Core;
using Valrefen.Revit;

namespace ElumTools;

public class PDFExportModelPreparationHandler
{
    private Document doc;
    /// <summary>
    /// Keyed by display style id, so two styles that share one display style keep only the later
    /// text type.
    /// </summary>
    private Dictionary<ElementId, ElementId> originalTextTypeIds = new Dictionary<ElementId, ElementId>(); // Store display style ID -> text type ID
    private List<ElementId> copiedTextTypeIds = new List<ElementId>(); // Store the new text type IDs to delete later

    public PDFExportModelPreparationHandler(Document doc)
    {
        this.doc = doc;
    }

    public Result PepareFamilies(List<ElumToolsAnalysisStyleInfo> analysisStyles)
    {
        var visualizationHandler = new VisualizationFamilyHandler(doc);

        Result result = Result.Succeeded;

        ElementId? textTypeId = null;

        // All copies and display style edits happen in one transaction; ModifyResultValueFamily
        // runs only after InvokeTransaction returns, and it receives null when no style stored a
        // text type.
        RevitTransactionWrapper.InvokeTransaction(doc, () =>
        {
            doc.Regenerate();

            foreach (ElumToolsAnalysisStyleInfo analysisStyle in analysisStyles)
            {
                PrepareTextTypeForStyle(analysisStyle);
                ApplyTextTypeToDisplayStyle(analysisStyle);

                // A view without a display style or valid text type stored nothing and is skipped.
                // With several styles, the last one's original text type is passed to the value
                // family.
                if (analysisStyle.OriginalDisplayStyleId != null && originalTextTypeIds.TryGetValue(analysisStyle.OriginalDisplayStyleId, out var originalTextTypeId))
                    textTypeId = originalTextTypeId;
            }
        }, "Prepare text annotation types for PDF export");

        // Apply the text type to the value family as well
        result = visualizationHandler.ModifyResultValueFamily(textTypeId);

        return result;
    }

    private void PrepareTextTypeForStyle(ElumToolsAnalysisStyleInfo analysisStyle)
    {
        // Ids that are null or not positive leave the style untouched: nothing is stored or
        // copied, and ApplyTextTypeToDisplayStyle later writes back the unchanged id.
        ElementId? currentTextTypeId = analysisStyle.TextTypeId;

        if (currentTextTypeId != null && currentTextTypeId.Value > 0)
        {
            // Store original text type for restoration
            originalTextTypeIds[analysisStyle.OriginalDisplayStyleId] = currentTextTypeId;

            TextNoteType? originalTextType = doc.GetElement(currentTextTypeId) as TextNoteType;

            if (originalTextType != null)
            {
                // Create a copy of the text type
                var newTextType = originalTextType.Duplicate((originalTextType.Name + "_PDFExport").GetUniqueName(new FilteredElementCollector(doc).OfClass(typeof(TextNoteType)).Select(x => x.Name)));

                var textTypeElement = doc.GetElement(newTextType.Id) as TextNoteType;

                if (textTypeElement != null)
                {
                    // Only the copy's size changes. For example, a style holding text type 5 ends
                    // up holding the copy's id, while 5 stays stored under its display style id
                    // for restoring.
                    textTypeElement.get_Parameter(BuiltInParameter.TEXT_SIZE).Set(0.00085301837270341207397382524322585d);

                    // Store the new ID
                    ElementId newTextTypeId = textTypeElement.Id;
                    copiedTextTypeIds.Add(newTextTypeId);
                    analysisStyle.TextTypeId = newTextTypeId;
                }
            }
        }
    }

    private void ApplyTextTypeToDisplayStyle(ElumToolsAnalysisStyleInfo analysisStyle)
    {
        AnalysisDisplayStyle? displayStyle = doc.GetElement(analysisStyle.OriginalDisplayStyleId) as AnalysisDisplayStyle;

        if (displayStyle != null)
        {
            var markersAndText = displayStyle.GetMarkersAndTextSettings();
            // Writes whichever id the style now holds, either the copy or the unchanged original;
            // a style whose display style id does not resolve to an AnalysisDisplayStyle is
            // skipped.
            markersAndText.TextTypeId = analysisStyle.TextTypeId;

            displayStyle.SetMarkersAndTextSettings(markersAndText);
        }
    }

    [Obsolete]
    public void ResetRevitFamilies(List<ElumToolsAnalysisStyleInfo> analysisStyles)
    {
        // Uses its own Transaction rather than the wrapper; styles whose display style id was
        // never stored are left as they are.
        using (Transaction t = new Transaction(doc, "Reset Revit text annotations"))
        {
            t.Start();
            foreach (var analysisStyle in analysisStyles)
            {
                // Restore the original text type to the display style
                ElementId styleId = analysisStyle.OriginalDisplayStyleId;
                if (originalTextTypeIds.ContainsKey(styleId))
                {
                    ElementId originalTextTypeId = originalTextTypeIds[styleId];

                    // Restore original text type
                    AnalysisDisplayStyle displayStyle = doc.GetElement(styleId) as AnalysisDisplayStyle;
                    if (displayStyle != null)
                    {
                        var markersAndText = displayStyle.GetMarkersAndTextSettings();
                        markersAndText.TextTypeId = originalTextTypeId;
                        displayStyle.SetMarkersAndTextSettings(markersAndText);
                    }

                    analysisStyle.TextTypeId = originalTextTypeId;
                }
            }

            foreach (var id in copiedTextTypeIds)
            {
                doc.Delete(id);
            }
            // Both collections are cleared after the copies are deleted, so a second call restores
            // and deletes nothing.
            copiedTextTypeIds.Clear();
            originalTextTypeIds.Clear();

            t.Commit();
        }
    }
}
