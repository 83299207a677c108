/*
 * Declares the grid rows a batch calculation works on, how they are loaded from named groups, and
 * how the user's selection is read.
 */
using System.ComponentModel;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// The rows of a batch calculation.
    /// </summary>
    public interface IBatchCalculationModel
    {
        BindingList<IHeliosCalculationBatchRow> Rows { get; }
        void LoadCalculationRows(Dictionary<string, string> batchCalculationGroups);
        bool HasSelectedRows();
        IEnumerable<IHeliosCalculationBatchRow> GetSelectedRows();
    }
}
