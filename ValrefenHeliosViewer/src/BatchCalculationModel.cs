/*
 * Keeps the batch grid's rows in one BindingList that is rebuilt from a name-to-path dictionary.
 * Each entry with a non-blank path becomes a row that starts checked and "Pending", with its task
 * loaded through the injected task management service. The selection queries read each row's
 * Calculate flag.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Valrefen.Helios;

namespace Valrefen.HeliosViewer;

public class BatchCalculationModel : IBatchCalculationModel
{
    private readonly BindingList<IHeliosCalculationBatchRow> _rows;
    private readonly ITaskManagementService _taskManagementService;

    public BatchCalculationModel(ITaskManagementService taskManagementService)
    {
        _rows = new BindingList<IHeliosCalculationBatchRow>();
        _taskManagementService = taskManagementService;
    }

    public BindingList<IHeliosCalculationBatchRow> Rows => _rows;

    /// <summary>
    ///     Load calculation rows from batch calculation groups
    /// </summary>
    public void LoadCalculationRows(Dictionary<string, string>? batchCalculationGroups)
    {
        // Clearing first means a null or empty dictionary leaves the list empty rather than
        // keeping the previous rows. ParseCalculationRows finishes ToList before any Add, so if
        // loading a task throws, the list stays empty.
        _rows.Clear();
        if (batchCalculationGroups != null && batchCalculationGroups.Count > 0)
            foreach (var row in ParseCalculationRows(batchCalculationGroups))
                _rows.Add(row);
    }

    /// <summary>
    ///     Check if any rows are selected
    /// </summary>
    public bool HasSelectedRows()
    {
        return _rows.Any(row => row.Calculate);
    }

    /// <summary>
    ///     Get selected rows for batch operations
    /// </summary>
    public IEnumerable<IHeliosCalculationBatchRow> GetSelectedRows()
    {
        // Where is lazy, so the result reflects the list and the flags as they are when it is
        // enumerated.
        return _rows.Where(row => row.Calculate);
    }

    /// <summary>
    ///     Parse batch calculation groups into rows
    /// </summary>
    private List<IHeliosCalculationBatchRow> ParseCalculationRows(
        Dictionary<string, string>? batchCalculationGroups)
    {
        if (batchCalculationGroups == null || batchCalculationGroups.Count == 0) return [];

        // Entries whose path is null or whitespace are dropped. For example, {"A":"a.xml","B":" "}
        // yields one row, named A. LoadCalculationTask runs once for each kept entry.
        return batchCalculationGroups
            .Where(kvp => !string.IsNullOrWhiteSpace(kvp.Value))
            .Select(kvp => (IHeliosCalculationBatchRow)new HeliosCalculationBatchRow
            {
                Calculate = true,
                Name = kvp.Key,
                Status = "Pending",
                FilePath = kvp.Value,
                Task = _taskManagementService.LoadCalculationTask(kvp.Value)
            })
            .ToList();
    }
}
