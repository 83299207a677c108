/*
 * Lets the user pick a spatial-element mode for each project category and writes those choices
 * back into a SpatialElementBooleanModeSettings object. The constructor builds one row per project
 * category, binds the rows to a grid grouped by mode, and shows the settings object in a property
 * grid. Selection, mouse and edit handlers let one combo change apply to several captured rows at
 * once. Only the OK click copies the row modes into the settings' four category lists.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;


namespace Valrefen.Revit
{
    [global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public partial class BooleanModeSettingsForm
    {
        private SpatialElementBooleanModeSettings Settings;
        private List<BuiltInCategoryExportMode> Categories;
        private Document Document;

        /// <summary>
        /// Rows captured for a multi-row edit; rebuilt only while MultipleEdit is false, so it
        /// keeps its contents after the grid selection shrinks to one row.
        /// </summary>
        private HashSet<object> SelectedObjects = new HashSet<object>();

        /// <summary>
        /// Set once more than one row is selected and cleared only by a press on a row indicator;
        /// while true, selection changes leave SelectedObjects alone and combo edits go to every
        /// captured row.
        /// </summary>
        private bool MultipleEdit = false;
        public BooleanModeSettingsForm(Document document, SpatialElementBooleanModeSettings settings) : base(ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Settings_Advanced_Geometry))
        {
            InitializeComponent();
            Document = document;
            Settings = settings;
            Icon = global::System.Drawing.Icon.FromHandle(My.Resources.Images.ApplicationSettingsCommand_Large.GetHicon());
            // Categories must be filled before it becomes the grid's data source below.
            ReadCategories();
            prpSettings.SelectedObject = settings;
            prpSettings.BestFit();
            grdCategories.DataSource = Categories;
            GridView1.BestFitColumns();
            // Mode sorts by enum value rather than display text, descending, with names ascending
            // inside each mode; grouping by mode then gives one expanded group per mode with its
            // count summary.
            GridView1.BeginSort();
            {
                colCategoryMode.SortMode = DevExpress.XtraGrid.ColumnSortMode.Value;
                colCategoryMode.SortOrder = DevExpress.Data.ColumnSortOrder.Descending;
                colCategoryName.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending;
            }
            GridView1.EndSort();
            colCategoryMode.Group();
            GridView1.ExpandAllGroups();
            // Fills the combo from the enum so each cell can show and pick any mode.
            RepositoryItemImageComboBox1.Items.AddEnum(typeof(SpatialElementElementMode));
            InitializeMultipleEdit();
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            // btnOk carries DialogResult.OK, so the form closes after this copy; Cancel skips it
            // and the category lists keep their old contents.
            WriteCategories();
        }

        private void ReadCategories()
        {
            Categories = new List<BuiltInCategoryExportMode>();
            foreach (Category category in Document.GetProjectCategories(false))
            {
                Categories.Add(new BuiltInCategoryExportMode(category, Settings.GetElementMode(category)));
            }
        }

        private void WriteCategories()
        {

            // Each list is cleared and refilled from the rows, so a category lands only in the
            // list matching its current mode; a row whose mode is none of these four lands in no
            // list.
            Settings.RemoveSlivers.Clear();
            foreach (BuiltInCategoryExportMode i in Categories.Where(x => x.Mode == SpatialElementElementMode.RemoveSlivers))
                Settings.RemoveSlivers.Add(i.BuiltInCategory);
            Settings.IncludeEntireElement.Clear();
            foreach (BuiltInCategoryExportMode i in Categories.Where(x => x.Mode == SpatialElementElementMode.IncludeEntireElement))
                Settings.IncludeEntireElement.Add(i.BuiltInCategory);
            Settings.IncludeEntireMesh.Clear();
            foreach (BuiltInCategoryExportMode i in Categories.Where(x => x.Mode == SpatialElementElementMode.IncludeEntireMesh))
                Settings.IncludeEntireMesh.Add(i.BuiltInCategory);
            Settings.ClipAndReconstructMesh.Clear();
            foreach (BuiltInCategoryExportMode i in Categories.Where(x => x.Mode == SpatialElementElementMode.ClipAndReconstructMesh))
                Settings.ClipAndReconstructMesh.Add(i.BuiltInCategory);
        }

        private void InitializeMultipleEdit()
        {
            GridView1.IndicatorWidth = 35;
            GridView1.OptionsSelection.MultiSelect = true;
            GridView1.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect;
            GridView1.OptionsSelection.EnableAppearanceFocusedRow = false;
        }

        private void PostEditor_EditValueChanged(object sender, EventArgs e)
        {
            MultipleEditPostEditorEditValueChanged(sender);
        }

        private void MultipleEditPostEditorEditValueChanged(object sender)
        {
            // With rows captured, the new value first goes to all of them, then PostEditor commits
            // it to the focused row and the refresh redraws the rest. Example: three rows
            // captured, picking IncludeEntireMesh in one sets Mode on all three.
            if (MultipleEdit)
                ApplyMultipleEdit((DevExpress.XtraEditors.BaseEdit)sender, GridView1.FocusedColumn);
            GridView1.PostEditor();
            if (MultipleEdit)
                grdCategories.RefreshDataSource();
        }

        private void ApplyMultipleEdit(DevExpress.XtraEditors.BaseEdit editor, DevExpress.XtraGrid.Columns.GridColumn column)
        {
            try
            {
                // Any other focused column leaves the captured rows unchanged.
                if (column.Equals(colCategoryMode))
                    ApplyMultipleEditValue(delegate (BuiltInCategoryExportMode x)
                  {
                      x.Mode = (SpatialElementElementMode)editor.EditValue;
                  });
            }
            catch (Exception ex)
            {
                // A failed cast or assignment is logged with the column name, value and value type
                // instead of being raised.
                Valrefen.Core.ExceptionExtensions.Log(ex, @"Could not apply multiple edit:" + global::System.Environment.NewLine + column.Name
                    + global::System.Environment.NewLine
                    + editor.EditValue.ToString() + global::System.Environment.NewLine
                    + editor.EditValue.GetType().ToString());
            }
        }

        private void ApplyMultipleEditValue(Action<BuiltInCategoryExportMode> action)
        {
            foreach (BuiltInCategoryExportMode x in SelectedObjects)
                action(x);
        }

        private void View1_RowStyle(object sender, DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs e)
        {
            MultipleEditSelectedRowStyle(e);
        }

        private void View1_SelectionChanged(object sender, DevExpress.Data.SelectionChangedEventArgs e)
        {
            MultipleEditSelectionChanged();
        }

        private void View1_MouseDown(object sender, global::System.Windows.Forms.MouseEventArgs e)
        {
            MultipleEditMouseDown(e);
        }

        private void MultipleEditSelectedRowStyle(DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs e)
        {
            BuiltInCategoryExportMode obj = GridView1.GetRow(e.RowHandle) as BuiltInCategoryExportMode;
            if (obj is not null && SelectedObjects.Contains(obj))
            {
                // HighPriority lets this white-on-black style override the grid's row appearances,
                // so captured rows stay marked after the grid's own selection moves.
                e.HighPriority = true;
                e.Appearance.BackColor = global::System.Drawing.Color.Black;
                e.Appearance.ForeColor = global::System.Drawing.Color.White;
            }
        }

        private void MultipleEditSelectionChanged()
        {
            if (MultipleEdit == false)
            {
                SelectedObjects.Clear();
                int[] selected = GridView1.GetSelectedRows();
                foreach (var x in selected)
                {
                    var row = GridView1.GetRow(x) as BuiltInCategoryExportMode;
                    if (row is not null)
                        SelectedObjects.Add(row);
                }
                grdCategories.RefreshDataSource();
            }

            // Checked after the rebuild, so the change that first reaches two selected rows is
            // still captured before the set freezes.
            if (GridView1.SelectedRowsCount > 1)
                MultipleEdit = true;
        }

        private void MultipleEditMouseDown(global::System.Windows.Forms.MouseEventArgs e)
        {
            var hitTest = GridView1.CalcHitInfo(e.Location);
            // A press on a row's indicator ends multi-edit so the next selection change rebuilds
            // the set; clicks on cells keep it.
            if (hitTest.InRow && hitTest.HitTest == DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitTest.RowIndicator)
                MultipleEdit = false;
        }
    }
}
