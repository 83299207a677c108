/*
 * Runs the batch calculation manager window in a loop that alternates between the window and
 * picking boundary elements in the Revit model. Each time the window closes with Retry and its
 * PerformModelSelection flag set, the service filters the user's pick and turns it into spatial
 * element info. The presenter then offers to create a group from it, and the window is shown
 * again. Any other close ends the loop and is turned into a BoundarySelectionResult. The window is
 * disposed when the loop ends, whatever the outcome.
 */
using System;
using System.Windows.Forms;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools.Revit.Commands.Calculate.BatchCalculator
{
    public class ModelSelectionWorkflow
    {
        private readonly IRoomSelectionView _view;
        private readonly ISpatialElementsService _service;
        private readonly BatchCalculationManagerPresenter _presenter;
        private readonly UIDocument _uiDoc;
        
        /// <summary>
        /// All four dependencies are required, and a null one throws before anything is stored.
        /// </summary>
        public ModelSelectionWorkflow(
            IRoomSelectionView view,
            ISpatialElementsService service,
            BatchCalculationManagerPresenter presenter,
            UIDocument uiDoc)
        {
            if (view == null)
            {
                throw new ArgumentNullException(nameof(view));
            }
            if (service == null)
            {
                throw new ArgumentNullException(nameof(service));
            }
            if (presenter == null)
            {
                throw new ArgumentNullException(nameof(presenter));
            }
            if (uiDoc == null)
            {
                throw new ArgumentNullException(nameof(uiDoc));
            }
            
            _view = view;
            _service = service;
            _presenter = presenter;
            _uiDoc = uiDoc;
        }

        public BoundarySelectionResult Execute()
        {
            DialogResult windowResult = DialogResult.None;
            bool shouldPerformSelection;
            BatchCalculationsManagerForm window = null;

            try
            {
                do
                {
                    // The same view object is returned on every pass, so each iteration reshows
                    // one form. A form closed after ShowDialog is hidden rather than disposed,
                    // which is what lets it be shown again.
                    window = CreateSelectionWindow();
                    windowResult = window.ShowDialog();
                    // Both values are read right after the window closes because the loop
                    // condition below reuses them.
                    shouldPerformSelection = window.PerformModelSelection;

                    if (ShouldPerformModelSelection(windowResult, shouldPerformSelection))
                    {
                        ProcessModelSelection();
                    }
                } while (ShouldPerformModelSelection(windowResult, shouldPerformSelection));

                return CreateBoundarySelectionResult(windowResult, window);
            }
            finally
            {
                DisposeWindow(window);
            }
        }

        private BatchCalculationsManagerForm CreateSelectionWindow()
        {
            return _view as BatchCalculationsManagerForm;
        }

        /// <summary>
        /// Both conditions must hold. Retry without the flag, or the flag without Retry, ends the
        /// loop.
        /// </summary>
        private bool ShouldPerformModelSelection(DialogResult windowResult, bool performSelection)
        {
            return windowResult == DialogResult.Retry && performSelection;
        }

        /// <summary>
        /// Failures here never end the loop. Null results return quietly, exceptions become an
        /// error message, and the window then reopens.
        /// </summary>
        private void ProcessModelSelection()
        {
            try
            {
                if (_uiDoc == null)
                {
                    _view.ShowErrorMessage("Document reference is null", "Model Selection Error");
                    return;
                }

                var modelSelection = SelectionExtensions.SelectBoundaryElements(_uiDoc);
                if (modelSelection == null)
                {
                    return;
                }

                var validSelection = _service.FilterValidBoundaries(modelSelection);
                if (validSelection == null)
                {
                    return;
                }

                var spatialElements = _service.GetSpatialElementsInfo(validSelection);
                // A group needs at least two elements. For example, a pick that yields a single
                // room opens no dialog.
                if (HasMinimumElementsForGroup(spatialElements))
                {
                    _presenter.ShowCreateGroupDialog(spatialElements);
                }
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error processing model selection: {ex.Message}", "Model Selection Error");
            }
        }

        private bool HasMinimumElementsForGroup(System.Collections.Generic.List<SpatialElementInfo> spatialElements)
        {
            if (spatialElements == null) return false;
            return spatialElements.Count >= 2;
        }

        /// <summary>
        /// OK with a non-null GroupsForCalculation gives a calculation result, and Yes gives the OK
        /// result. Every other close, including OK with no groups, gives a cancellation result.
        /// </summary>
        private BoundarySelectionResult CreateBoundarySelectionResult(DialogResult windowResult, BatchCalculationsManagerForm window)
        {
            if (windowResult == DialogResult.OK && window?.GroupsForCalculation != null)
            {
                return BoundarySelectionResult.GetCalculationResult(window.GroupsForCalculation);
            }
            else if (windowResult == DialogResult.Yes)
            {
                return BoundarySelectionResult.GetOkResult();
            }
            else
            {
                return BoundarySelectionResult.GetCancelationResult();
            }
        }

        private void DisposeWindow(BatchCalculationsManagerForm window)
        {
            if (window != null)
            {
                window.Dispose();
            }
        }
    }
}
