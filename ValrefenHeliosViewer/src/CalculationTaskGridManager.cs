/*
 * Defines plain event-argument types that carry a DataGridView cell's column and row position and
 * its column and field names for click and value-change events. It also defines a form-closing
 * request whose handlers can veto the close through Cancel.
 */
namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Event arguments for DataGridView cell click events.
    /// </summary>
    public class CellContentClickEventArgs : EventArgs
    {
        public int ColumnIndex { get; set; }
        public int RowIndex { get; set; }
        public string ColumnName { get; set; }
        public string FieldName { get; set; }

        /// <summary>
        /// FieldName defaults to an empty string, so callers that pass only position and column
        /// name still get a non-null field name.
        /// </summary>
        public CellContentClickEventArgs(int columnIndex, int rowIndex, string columnName, string fieldName = "")
        {
            ColumnIndex = columnIndex;
            RowIndex = rowIndex;
            ColumnName = columnName;
            FieldName = fieldName;
        }
    }

    /// <summary>
    /// Event arguments for DataGridView cell value changed events.
    /// </summary>
    public class CellValueChangedEventArgs : EventArgs
    {
        public int ColumnIndex { get; set; }
        public int RowIndex { get; set; }
        public string ColumnName { get; set; }
        public string FieldName { get; set; }

        public CellValueChangedEventArgs(int columnIndex, int rowIndex, string columnName, string fieldName = "")
        {
            ColumnIndex = columnIndex;
            RowIndex = rowIndex;
            ColumnName = columnName;
            FieldName = fieldName;
        }
    }

    public class FormClosingRequestedEventArgs : EventArgs
    {
        public bool Cancel { get; set; }

        /// <summary>
        /// Cancel starts as false and becomes true only if something sets it after construction.
        /// </summary>
        public FormClosingRequestedEventArgs()
        {
            Cancel = false;
        }
    }
}
