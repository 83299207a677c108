/*
 * Exports analysis results to PDF by temporarily adding result objects to the chosen views and
 * then exporting them. Execute asks the user for export options and opens a transaction group.
 * Inside one transaction it reads each selected view's analysis display style and builds visual
 * results with it, expanding sheets into their placed views. The collected style list goes to the
 * family preparation handler, and a second transaction runs the PDF export. The finally block
 * rolls the group back, so the printing changes are discarded whether the export succeeds, is
 * cancelled or throws.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB.Analysis;
using Autodesk.Revit.UI;
using Valrefen.Core.Extensions;
using Valrefen.Revit;
using Autodesk.Revit.DB;
using View = Autodesk.Revit.DB.View;
using TaskDialog = Autodesk.Revit.UI.TaskDialog;

namespace ElumTools
{
    [Transaction(TransactionMode.Manual), SupportedOSPlatform("windows")]
    public class PrintResultCommand : ElumToolsCommand
    {
        /// <summary>
        /// Licence and an initialized document are required, but validation and an active graphical
        /// view are not; the views to print come from the export dialog.
        /// </summary>
        protected override bool RequiresLicense => true;
        protected override bool RequiresValidatedDocument => false;
        protected override bool RequiresInitializedDocument => true;
        protected override bool RequiresActiveGraphicalView => false;

        protected override ElumToolsCommandAvailability CommandAvailablity => ElumToolsCommandAvailability.ProjectDocument;

        public override Result Execute()
        {
            if (Doc == null)
            {
                RevitMessages.NullReferenceDetected(nameof(Document));
                return Result.Failed;
            }
            var activeView = Doc.ActiveView;
            // A 3D active view stops the command before any dialog or transaction, while a null
            // active view passes this check.
            if (activeView != null && activeView.ViewType == ViewType.ThreeD)
            {
                TaskDialog.Show("ElumTools", "Please use the ElumTools Print PDF command with a 2D view active. 3D views are not supported for this operation.");
                return Result.Cancelled;
            }
            var preparationHandler = new PDFExportModelPreparationHandler(Doc);
            var transactionGroup = new TransactionGroup(Doc, "Print Active Result");
            var resultVisualizer = new ResultVisualizer(Doc);
            var analysisStyleList = new List<ElumToolsAnalysisStyleInfo>();

            try
            {
                // retrieve pdf export options
                var exportOptions = LaunchForm(Doc);
                // A closed or cancelled dialog ends the command before the transaction group
                // starts, so nothing needs rolling back.
                if (exportOptions == null)
                    return Result.Cancelled;

                // start transaction group
                transactionGroup.Start();

                // calculate and build a list of file paths to print
                analysisStyleList = RevitTransactionWrapper.InvokeTransaction(Doc, () => CreateObjectsForPrinting(exportOptions, resultVisualizer), "Create printing objects");

                // prepare the families for printing and save locations for the next step
                if (exportOptions != null && analysisStyleList.Any())
                {
                    // Runs only when at least one view yielded style info; with an empty list the
                    // export still runs. Cancelled or Failed from preparation is returned as is,
                    // and the finally block then rolls back the group.
                    var prepareResult = preparationHandler.PepareFamilies(analysisStyleList);
                    if (prepareResult == Result.Cancelled || prepareResult == Result.Failed)
                        return prepareResult;
                }

                // Export the pdf
                RevitTransactionWrapper.InvokeTransaction(Doc, () =>
                {
                    // The exporter runs in its own transaction, after the first transaction has
                    // created the result objects and regenerated the document.
                    var exporter = new PDFExporter(Doc);
                    exporter.ExportViewToPDF(exportOptions);
                }, "Export pdf");

                return Result.Succeeded;
            }
            catch (Exception e)
            {
                // Any exception from the dialog, object creation, preparation or export is shown
                // to the user and turned into Failed instead of propagating.
                TaskDialog.Show("Error", "Failed to print active result: " + e.Message);
                if (transactionGroup != null && transactionGroup.HasStarted())
                {
                    transactionGroup.RollBack();
                }
                return Result.Failed;
            }
            finally
            {
                // Runs on every exit path, including success, so the printing objects are
                // discarded even after a successful export.
                if (transactionGroup != null && transactionGroup.HasStarted())
                {
                    transactionGroup.RollBack();
                }
            }
        }

        /// <summary>
        /// A sheet contributes one entry for each placed view that yields style info, and any other
        /// view contributes at most one. The list passed to CreateObjectsOnView is only appended to
        /// here. Regenerate runs once, after all views have been processed.
        /// </summary>
        private List<ElumToolsAnalysisStyleInfo> CreateObjectsForPrinting(ElumToolsPDFExportOptions exportOptions, ResultVisualizer resultVisualizer)
        {
            var analysisStyles = new List<ElumToolsAnalysisStyleInfo>();
            foreach (var view in exportOptions.Views)
            {

                if (view is ViewSheet viewSheet)
                {
                    var viewIds = viewSheet.GetAllPlacedViews();
                    foreach (var viewId in viewIds)
                    {
                        var placedView = view.Document.GetElement(viewId) as View;
                        var styleInfo = CreateObjectsOnView(resultVisualizer, analysisStyles, placedView);
                        if (styleInfo != null)
                            analysisStyles.Add(styleInfo);
                    }
                }
                else
                {
                    var styleInfo = CreateObjectsOnView(resultVisualizer, analysisStyles, view);
                    if (styleInfo != null)
                        analysisStyles.Add(styleInfo);
                }
            }
            Doc.Regenerate();
            return analysisStyles;
        }

        /// <summary>
        /// Returns null and builds nothing when the view's style could not be read; otherwise the
        /// visualizer draws the result with that style, and the same info is returned for the
        /// caller to collect.
        /// </summary>
        private static ElumToolsAnalysisStyleInfo CreateObjectsOnView(ResultVisualizer resultVisualizer, List<ElumToolsAnalysisStyleInfo> analysisStyles, View view)
        {
            var styleInfo = GetAnalysisStyleInfo(view);
            if (styleInfo == null)
                return null;
            resultVisualizer.BuildResult(view, styleInfo);
            return styleInfo;
        }

        /// <summary>
        /// Blocks on a modal dialog: OK yields the form's PDFOptions, and any other result yields
        /// null. The form is disposed on leaving, after the options have been read.
        /// </summary>
        public ElumToolsPDFExportOptions? LaunchForm(Document Doc)
        {
            using var pdfExportForm = new PDFExportOptionsForm(Doc);
            var dialogResult = pdfExportForm.ShowDialog();
            if (dialogResult == DialogResult.OK)
            {
                var pdfOptions = pdfExportForm.PDFOptions;
                return pdfExportForm.PDFOptions;
            }
            return null;
        }

        /// <summary>
        /// Copies an analysis display style's colour ramp, marker settings and text settings into a
        /// new info object. A view with no style id, or whose id does not resolve to an
        /// AnalysisDisplayStyle, still gets an empty info object and is still drawn. Only an
        /// exception or null from reading the marker and text settings returns null, which skips
        /// the view.
        /// </summary>
        private static ElumToolsAnalysisStyleInfo? GetAnalysisStyleInfo(View view)
        {
            var currentAnalysisStyleId = view.AnalysisDisplayStyleId;
            var styleInfo = new ElumToolsAnalysisStyleInfo();
            // Ids with a value of zero or less are treated as no style.
            if (currentAnalysisStyleId != null && currentAnalysisStyleId.Value > 0)
            {
                var currentAnalysisStyle = view.Document.GetElement(currentAnalysisStyleId) as AnalysisDisplayStyle;
                if (currentAnalysisStyle != null)
                {
                    var currentColorSettings = currentAnalysisStyle.GetColorSettings();
                    AnalysisDisplayMarkersAndTextSettings currentMarkersAndTextSettings = null;
                    try
                    {
                        currentMarkersAndTextSettings = currentAnalysisStyle.GetMarkersAndTextSettings();
                    }
                    catch (Exception e)
                    {
                        return null;
                    }

                    if (currentMarkersAndTextSettings == null)
                    {
                        return null;
                    }
                    var markerSize = currentMarkersAndTextSettings.MarkerSize;
                    double rounding = currentMarkersAndTextSettings.Rounding;
                    var textTypeId = currentMarkersAndTextSettings.TextTypeId;
                    // Colours run from minimum through the intermediates to maximum, so a style
                    // with two intermediate colours gives a four-entry list.
                    var colorList = new List<Color>() { currentColorSettings.MinColor };
                    foreach (var col in currentColorSettings.GetIntermediateColors()) colorList.Add(col.Color);
                    colorList.Add(currentColorSettings.MaxColor);
                    styleInfo.Colors = colorList;
                    styleInfo.MarkerSize = markerSize;
                    styleInfo.Rounding = currentMarkersAndTextSettings.Rounding;
                    styleInfo.TextTypeId = textTypeId;
                    styleInfo.TextVisibility = currentMarkersAndTextSettings.TextLabelType;
                    styleInfo.MarkerType = currentMarkersAndTextSettings.MarkerType;
                    // Keeps the id of the style the colours and settings were read from.
                    styleInfo.OriginalDisplayStyleId = currentAnalysisStyleId;
                }
            }
            return styleInfo;
        }
    }
}
