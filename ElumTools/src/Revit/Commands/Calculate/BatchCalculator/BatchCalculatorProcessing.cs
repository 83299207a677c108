/*
 * Turns the result of the room-group selection step into a Revit command result, and runs the
 * export and opens the calculation viewer when there are groups to calculate.
 * BatchCalculationResultProcessor checks the selection with BoundarySelectionResultValidator. It
 * then builds a CalculationSetsExportHandler from its document, links, phase and spatial service.
 * It drives the export while a progress dialog reports each group and supplies the cancel flag.
 * Cancelled, empty and produced exports map to the Cancelled, Failed and viewer-launch outcomes
 * respectively.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using System.Threading;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;

namespace ElumTools.Revit.Commands.Calculate.BatchCalculator
{
    [SupportedOSPlatform("windows")]
    public class BatchCalculationResultProcessor
    {
        private readonly BoundarySelectionResultValidator _validator;
        private readonly Document _document;
        private readonly List<LinkedDocumentInfo> _links;
        private readonly Phase _phase;
        private readonly SpatialElementsService _spatialService;

        /// <summary>
        /// Only document and spatialService are checked. Links and phase are stored as given and
        /// passed on to the export handler.
        /// </summary>
        public BatchCalculationResultProcessor(Document document, List<LinkedDocumentInfo> links,
            Phase phase, SpatialElementsService spatialService)
        {
            if (document == null)
            {
                throw new ArgumentNullException(nameof(document));
            }
            if (spatialService == null)
            {
                throw new ArgumentNullException(nameof(spatialService));
            }
            _validator = new BoundarySelectionResultValidator();
            _document = document;
            _links = links;
            _phase = phase;
            _spatialService = spatialService;
        }

        /// <summary>
        /// Checks run in order. A null or cancelled selection gives Cancelled, a succeeded
        /// selection with no groups gives Succeeded, and any other selection without groups also
        /// gives Succeeded. A selection whose DialogResult is neither Succeeded nor Cancelled but
        /// which has groups still reaches the export.
        /// </summary>
        public Result ProcessAndLaunch(BoundarySelectionResult selectionResult)
        {
            if (selectionResult == null || _validator.IsCancelled(selectionResult))
            {
                return Result.Cancelled;
            }

            if (_validator.IsSuccessfulButEmpty(selectionResult))
            {
                return Result.Succeeded;
            }

            if (!_validator.HasValidGroups(selectionResult))
            {
                return Result.Succeeded;
            }

            return ExportAndLaunchCalculation(selectionResult.RoomGroups);
        }

        private Result ExportAndLaunchCalculation(List<RoomGroup> groups)
        {
            if (groups.IsNullOrEmptyValrefen())
            {
                return Result.Succeeded;
            }

            using (var progressDialog = new BatchCalculationExportProgressDialog())
            {
                // The dialog is shown modeless, so the export runs on this thread while the dialog
                // stays visible. The two callbacks forward each group's progress to the dialog and
                // let the handler read its cancel flag.
                progressDialog.Show();
                var exportHandler = CreateExportHandler();
                var heliosExportsData = exportHandler.GetHeliosExport(
                    groups,
                    (current, total, groupName) => 
                        progressDialog.UpdateProgress(current, total, groupName),
                    () => progressDialog.IsCancelled
                );

                // A null export or a confirmed cancel gives Cancelled, even if some data was
                // produced. A non-null but empty export gives Failed.
                if (heliosExportsData == null || progressDialog.IsCancelled)
                {
                    progressDialog.Close();
                    return Result.Cancelled;
                }

                if (heliosExportsData.IsNullOrEmptyValrefen())
                {
                    progressDialog.Close();
                    return Result.Failed;
                }

                progressDialog.Complete();
                // Blocks this thread for half a second so the completed state stays on screen
                // before the dialog closes and the viewer opens.
                System.Threading.Thread.Sleep(500);
                progressDialog.Close();

                return LaunchCalculationViewer(heliosExportsData);
            }
        }

        private CalculationSetsExportHandler CreateExportHandler()
        {
            if (_document == null || _spatialService == null)
            {
                throw new InvalidOperationException("Required dependencies are not initialized");
            }

            return new CalculationSetsExportHandler(_document, _links, _phase, _spatialService);
        }

        private static Result LaunchCalculationViewer(IEnumerable<HeliosExport> heliosExportsData)
        {
            HeliosExport.OpenCalculationViewerBatchCalculator(heliosExportsData);
            return Result.Succeeded;
        }
    }

    [SupportedOSPlatform("windows")]
    public class BoundarySelectionResultValidator
    {
        /// <summary>
        /// True only when the dialog succeeded and the groups list is null or empty.
        /// </summary>
        public bool IsSuccessfulButEmpty(BoundarySelectionResult result)
        {
            if (result == null) return false;
            // A null RoomGroups counts as empty, as in HasValidGroups.
            return result.DialogResult == Result.Succeeded && (result.RoomGroups == null || !result.RoomGroups.Any());
        }

        public bool IsCancelled(BoundarySelectionResult result)
        {
            // A missing result counts as cancelled, and ProcessAndLaunch checks this first, so a
            // null never reaches the other checks there.
            if (result == null) return true;
            return result.DialogResult == Result.Cancelled;
        }

        public bool HasValidGroups(BoundarySelectionResult result)
        {
            if (result == null) return false;
            return result.RoomGroups != null && result.RoomGroups.Any();
        }
    }
}
