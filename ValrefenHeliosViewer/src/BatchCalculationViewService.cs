/*
 * Collects the batch rows the user has selected. When the view is a HeliosCalculationManager, it
 * reads them straight from that manager's batch grid; any other view falls back to asking the
 * model.
 */
namespace Valrefen.HeliosViewer
{
    public class BatchCalculationViewService
    {
        private readonly IBatchCalculationView _view;
        private readonly IBatchCalculationModel _model;

        public BatchCalculationViewService(IBatchCalculationView view, IBatchCalculationModel model)
        {
            _view = view;
            _model = model;
        }

        public List<IHeliosCalculationBatchRow> GetSelectedRowsFromView()
        {
            if (_view is HeliosCalculationManager)
            {
                var manager = (HeliosCalculationManager)_view;
                var selectedRows = new List<IHeliosCalculationBatchRow>();

                foreach (int rowHandle in manager.GridViewBatch.GetSelectedRows())
                {
                    // Negative handles are skipped, and so are rows whose object is not a batch
                    // row, so the returned list can be shorter than the grid selection.
                    if (rowHandle < 0) continue;

                    var rowObject = manager.GridViewBatch.GetRow(rowHandle);
                    if (rowObject is IHeliosCalculationBatchRow batchRow)
                    {
                        selectedRows.Add(batchRow);
                    }
                }

                return selectedRows;
            }
            // ToList puts the model's selection into a new list for the caller.
            return _model.GetSelectedRows().ToList();
        }
    }
}
