/*
 * Shows a dialog of two DevExpress grids: Revit views chosen by checkbox, and named view groups.
 * Selecting views redraws each group's checkbox as checked, unchecked or mixed. Checking or
 * unchecking a group selects or unselects every view in that group. Group rows can save the
 * current view selection as the group's members, be copied under a unique name, be deleted or be
 * renamed, and each change is written into the views' own Groups. Initial checks and the Isolate
 * option come from static per-document dictionaries, and callers read the outcome through
 * SelectedViews, SelectedGroups and IsolateViews.
 */
using Valrefen.Core;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.ViewInfo;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using ValrefenCore = Valrefen.Core;
using ValrefenRevit = Valrefen.Revit;
using ValrefenUI = Valrefen.UI;

namespace ElumTools
{
    [global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public class CalculateViewsForm : ValrefenUI.ValrefenForm
    {
        #region Private Fields
        /// <summary>
        /// Backing list for the views grid, built from a copy of the incoming sequence so it is
        /// enumerated once; group membership lives on these items, not on the group rows.
        /// </summary>
        private BindingList<ValrefenRevit.ViewWrapper> ProjectViews;
        /// <summary>
        /// Group rows hold only a name; which views belong to a group is always read from each
        /// view's Groups.
        /// </summary>
        private BindingList<GroupRecord> ProjectGroups;
        /// <summary>
        /// Set by RowUpdated when it has just saved the new item row; the button click handler
        /// reads it and then clears it.
        /// </summary>
        private bool NewItemRowUpdating;
        /// <summary>
        /// True only while a button click handler runs, so RowUpdated can tell a click-driven
        /// commit from the user leaving the row.
        /// </summary>
        private bool GroupEditorButtonClicked;
        #endregion

        #region Public Constructors
        public CalculateViewsForm(ValrefenCore.ValrefenSettingsProviderInfo info, IEnumerable<ValrefenRevit.ViewWrapper> views) : base(info, ValrefenRevit.ApplicationData.GetHelpTopicProvider(ValrefenRevit.ElumToolsHelpId.CalculateViews))
        {
            // The grids and columns are created here, so this must run before the data sources are
            // assigned below.
            InitializeComponent();
            ProjectViews = new(views.ToList());
            // Each distinct group name found on any view becomes one row, in alphabetical order.
            var availableGroups = ProjectViews.SelectMany(x => x.Groups).Distinct().Select(x => new GroupRecord(x)).OrderBy(x => x.GroupName).ToList();
            ProjectGroups = new(availableGroups);
            // Lets the grid's new item row at the bottom create blank GroupRecord rows.
            ProjectGroups.AllowNew = true;
            // Both grids are bound before Initialize, which selects rows by handle and so needs
            // the rows to exist.
            GridControlViews.DataSource = ProjectViews;
            GridControlViewGroups.DataSource = ProjectGroups;
            Initialize();
        }
        #endregion

        #region Private Methods
        private void Initialize()
        {
            // First throws when no views were passed in, so the dialog needs at least one view.
            // The document of the first view keys both stored settings.
            var doc = ProjectViews.First().Document;
            // Restores the selection last stored for this document. Rows whose view UniqueId is
            // not in the stored set are unselected, so the stored set fully decides the initial
            // checks.
            if (SelectedViewIdsSettings.GetValueOrDefaultValrefen(doc) is HashSet<string> storedSelectedViews)
            {
                // Runs over every view in list order, so the loop index is also the index into
                // ProjectViews.
                foreach (var index in Enumerable.Range(0, ProjectViews.Count))
                {
                    // Rows are mapped from list index to row handle before any sorting is applied.
                    var rowHandle = GridViewView.GetRowHandle(index);
                    // UniqueId is the key kept in the stored set, so a view is matched by id
                    // rather than by object.
                    if (storedSelectedViews.Contains(ProjectViews[index].View.UniqueId))
                    {
                        GridViewView.SelectRow(rowHandle);
                    }
                    else
                    {
                        GridViewView.UnselectRow(rowHandle);
                    }
                }
            }
            // optCombined starts checked in the designer; since both radio buttons sit in Panel1,
            // checking optIsolated here unchecks it.
            optIsolated.Checked = IsolateViewsSettings.GetValueOrDefaultValrefen(doc);
            // Sorting is set only after the stored selection has been applied by index.
            columnViewName.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending;
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Rebuilt on every selection change of the views grid, in the order the grid returns
        /// selected row handles.
        /// </summary>
        public IReadOnlyList<ValrefenRevit.ViewWrapper> SelectedViews => _SelectedViews;
        /// <summary>
        /// Replaced as a new list on each group selection change; the selection handler compares
        /// the old list against the new one.
        /// </summary>
        public IReadOnlyList<GroupRecord> SelectedGroups => _SelectedGroups;
        /// <summary>
        /// Static, so the choice lasts across dialog instances for as long as the add-in is loaded.
        /// It is kept per Revit document.
        /// </summary>
        public static Dictionary<Document, bool> IsolateViewsSettings { get; set; } = new();
        /// <summary>
        /// Holds view UniqueIds per document, read back by Initialize to restore the checked views.
        /// </summary>
        public static Dictionary<Document, HashSet<string>> SelectedViewIdsSettings { get; set; } = new();
        /// <summary>
        /// False means Combine is checked, because the two radio buttons in Panel1 exclude each
        /// other.
        /// </summary>
        public bool IsolateViews => optIsolated.Checked;
        #endregion

        #region Views GridView
        /// <summary>
        /// Replaced rather than cleared, so a reference taken earlier still holds the previous
        /// selection.
        /// </summary>
        private List<ValrefenRevit.ViewWrapper> _SelectedViews = new();
        /// <summary>
        /// Both grids are refreshed because the group checkboxes and buttons are computed from the
        /// view selection.
        /// </summary>
        private void UpdateDialog()
        {
            GridViewView.RefreshData();
            GridViewGroups.RefreshData();
        }
        private void UpdateGridViewView()
        {
            GridViewView.RefreshData();
        }
        /// <summary>
        /// Keeps _SelectedViews in step with the checked rows of the views grid.
        /// </summary>
        private void GridViewView_SelectionChanged(object sender, DevExpress.Data.SelectionChangedEventArgs e)
        {
            // Returns row handles, which GetRow below turns back into ViewWrapper items.
            var selectedRows = GridViewView.GetSelectedRows();
            _SelectedViews = [];
            foreach (var index in selectedRows)
            {
                var record = (ValrefenRevit.ViewWrapper)GridViewView.GetRow(index);
                _SelectedViews.Add(record);
                // Assigning the property to itself runs its setter for each newly selected view.
                record.DaylightFunctionForm = record.DaylightFunctionForm;
            }
            // Both grids are refreshed because the group checkboxes are computed from the current
            // view selection.
            UpdateDialog();
        }

        /// <summary>
        /// Handled while the value is still changing, so the choice is copied to the other selected
        /// views at the moment it is picked.
        /// </summary>
        private void GridViewView_CellValueChanging(object sender, CellValueChangedEventArgs e)
        {
            // A daylight function picked in one cell is applied to every selected view, not only
            // to the edited row.
            if (e.Column.FieldName == columnDaylightFunction.FieldName)
            {
                // If the edited row is itself selected it is set here too; if it is not selected,
                // only the normal edit applies to it.
                foreach (var rowHandle in GridViewView.GetSelectedRows())
                    GridViewView.SetRowCellValue(rowHandle, e.Column, e.Value);
                // The data source is refreshed before the view so every changed row is redrawn.
                GridControlViews.RefreshDataSource();
                UpdateGridViewView();
            }
        }
        #endregion

        #region Groups GridView
        private List<GroupRecord> _SelectedGroups = new();
        /// <summary>
        /// One row of the groups grid, holding only the group's name.
        /// </summary>
        public class GroupRecord
        {
            /// <summary>
            /// BindingList needs this parameterless constructor to create the blank row that
            /// AllowNew enables.
            /// </summary>
            public GroupRecord() { }
            public GroupRecord(string name)
            {
                GroupName = name;
            }
            /// <summary>
            /// Null on a newly created row until a name is typed.
            /// </summary>
            public string GroupName { get; set; }
        }
        private void GridViewGroups_SelectionChanged(object sender, DevExpress.Data.SelectionChangedEventArgs e)
        {
            // Holds the previous list; _SelectedGroups is replaced below, not cleared in place.
            var oldSelectedGroups = SelectedGroups;
            // Selected row handles in the groups grid, turned into records below.
            var selectedRows = GridViewGroups.GetSelectedRows();
            _SelectedGroups = [];
            foreach (var index in selectedRows)
                _SelectedGroups.Add((GroupRecord)GridViewGroups.GetRow(index));
            bool value;
            GroupRecord alteredGroup;
            // One checkbox changes per event. A longer list means a group was checked, so its
            // views get selected; otherwise a group was unchecked and its views get unselected. If
            // several changed at once, only the first difference is acted on.
            if (oldSelectedGroups.Count < SelectedGroups.Count)
            {
                value = true;
                // Except compares GroupRecord by reference, since the class does not override
                // Equals. Example: old [A], new [A, B] gives value true and alteredGroup B.
                alteredGroup = SelectedGroups.Except(oldSelectedGroups).FirstOrDefault();
            }
            else
            {
                value = false;
                alteredGroup = oldSelectedGroups.Except(SelectedGroups).FirstOrDefault();
            }
            // alteredGroup is null when the selection holds the same number of groups but no group
            // differs.
            var alteredViews = ProjectViews.Where(x => x.Groups.Contains(alteredGroup?.GroupName.EmptyIfNull()));
            // The index is passed as a row handle both to GetRow and to SelectRow or UnselectRow.
            foreach (var index in Enumerable.Range(0, GridViewView.RowCount))
            {
                if (alteredViews.Contains((ValrefenRevit.ViewWrapper)GridViewView.GetRow(index)))
                {
                    if (value)
                    {
                        GridViewView.SelectRow(index);
                    }
                    else
                    {
                        GridViewView.UnselectRow(index);
                    }
                }
            }
            // Redraws the focused row so its tri-state checkbox matches the new view selection.
            GridViewGroups.RefreshRow(GridViewGroups.FocusedRowHandle);
        }

        /// <summary>
        /// Replaces what the selector checkbox shows with the three-way state derived from the
        /// views.
        /// </summary>
        private void GridViewGroups_CustomDrawCell(object sender, RowCellCustomDrawEventArgs e)
        {
            // Only the built-in checkbox selector column is redrawn, so it shows the state from
            // GetCheckBoxState rather than plain row selection.
            if (e.Column.FieldName == "DX$CheckboxSelectorColumn")
            {
                var viewInfo = ((GridCellInfo)e.Cell).ViewInfo;
                // A null record, for which nothing is changed, falls back to the grid's default
                // drawing.
                var rec = (GroupRecord)GridViewGroups.GetRow(e.RowHandle);
                if (rec is not null)
                {
                    // Only cells whose editor view info is a check edit have their EditValue
                    // overridden.
                    if (viewInfo is CheckEditViewInfo)
                    {
                        switch (GetCheckBoxState(rec))
                        {
                            case DataGridViewTriState.True:
                                {
                                    viewInfo.EditValue = true;
                                    break;
                                }

                            case DataGridViewTriState.False:
                                {
                                    viewInfo.EditValue = false;
                                    break;
                                }

                            case DataGridViewTriState.NotSet:
                                {
                                    viewInfo.EditValue = null;
                                    break;
                                }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Selected views only: True. Unselected views only: False. Both: NotSet, drawn as
        /// indeterminate. A group on no view falls back to whether its row itself is selected, so a
        /// newly added group stays checked.
        /// </summary>
        private DataGridViewTriState GetCheckBoxState(GroupRecord record)
        {
            // Every group name carried by at least one selected view.
            var groupWithAllViews = SelectedViews.Select(x => x.Groups).SelectMany(x => x).Distinct();
            // Every group name carried by at least one unselected view. Example: V1 selected with
            // [A], V2 unselected with [A, B]: A gives NotSet, B gives False, and C, on no view,
            // uses the row's own selection.
            var groupWithSomeViews = ProjectViews.Except(SelectedViews).Select(x => x.Groups).SelectMany(x => x).Distinct();
            var allViewsHaveGroup = groupWithAllViews.Contains(record.GroupName);
            var someViewsHaveGroup = groupWithSomeViews.Contains(record.GroupName);
            if (allViewsHaveGroup && someViewsHaveGroup)
                return DataGridViewTriState.NotSet;
            else if (allViewsHaveGroup)
                return DataGridViewTriState.True;
            else if (someViewsHaveGroup)
                return DataGridViewTriState.False;
            // Reference comparison, so only this exact row object counts as selected.
            var value = SelectedGroups.Contains(record);
            if (value)
                return DataGridViewTriState.True;
            return DataGridViewTriState.False;
        }

        /// <summary>
        /// Runs before an edited value is committed, so the name stored and later passed to
        /// CellValueChanged is already the adjusted one.
        /// </summary>
        private void GridViewGroups_ValidatingEditor(object sender, BaseContainerValidateEditorEventArgs e)
        {
            var view = (GridView)sender;
            // Null field names are compared as empty strings, so a null and an empty name count as
            // equal.
            if ((view.FocusedColumn.FieldName ?? "") == (ColumnGroupName.FieldName ?? ""))
            {
                // Edited names are made unique against all existing group names, so two rows never
                // share a name.
                e.Value = e.Value.ToString().GetUniqueName(ProjectGroups.Select(x => x.GroupName));
            }
        }

        /// <summary>
        /// Chooses which button editor a group cell shows while it is only being displayed, not
        /// edited.
        /// </summary>
        private void GridViewGroups_CustomRowCellEdit(object sender, CustomRowCellEditEventArgs e)
        {
            var view = (GridView)sender;
            if ((e.Column.FieldName ?? "") == (ColumnGroupName.FieldName ?? ""))
            {
                // The new item row shows only disabled buttons until an editor opens on it. Then
                // CustomRowCellEditForEditing gives it the Save button.
                if (view.IsNewItemRow(e.RowHandle))
                {
                    e.RepositoryItem = btnDisabled;
                }
                else if (SaveButtonEnabled((GroupRecord)view.GetRow(e.RowHandle)))
                {
                    // Every button of this editor is enabled: Save, Copy and Delete.
                    e.RepositoryItem = btnSaveCopyRemove;
                }
                else
                {
                    // Same three buttons, but Save is disabled because the group already matches
                    // the current view selection.
                    e.RepositoryItem = btnCopyRemove;
                }
            }
        }
        /// <summary>
        /// While an editor is open on the new item row, this swaps in the editor with the Save
        /// button.
        /// </summary>
        private void GridViewGroups_CustomRowCellEditForEditing(object sender, CustomRowCellEditEventArgs e)
        {
            var view = (GridView)sender;
            if (view.IsNewItemRow(e.RowHandle))
            {
                if (e.Column.FieldName == nameof(GroupRecord.GroupName))
                {
                    // In this editor only the first button, Save, is enabled, so Save is the only
                    // action on a new row.
                    e.RepositoryItem = btnSave;
                }
            }
        }

        /// <summary>
        /// Returns false when every selected view has the group and no unselected view has it. With
        /// no views selected, the first test is true for any group.
        /// </summary>
        private bool SaveButtonEnabled(GroupRecord record)
        {
            // All is true on an empty sequence, which is what makes this test true when no view is
            // selected.
            var viewsWithGroup = SelectedViews.Select(x => x.Groups.Contains(record.GroupName)).All(x => x);
            // Example: V1 selected with A and V2 unselected without A gives true here, the group
            // already matches, and Save is disabled.
            var viewsWithoutGroup = ProjectViews.Except(SelectedViews).Select(x => x.Groups).Select(x => !x.Contains(record.GroupName)).All(x => x);
            var projectView = viewsWithGroup && viewsWithoutGroup;
            if (projectView)
                return false;
            return true;
        }

        private void GridViewGroups_RowUpdated(object sender, RowObjectEventArgs e)
        {
            // Converts the row handle to a visible index, then to a controller row, so the list
            // source index can be read.
            var visibleIndex = GridViewGroups.GetVisibleIndex(e.RowHandle);
            var controllerRow = GridViewGroups.DataController.GetControllerRowHandle(visibleIndex);
            // int.MinValue stands for the new item row. It is saved only when the commit came from
            // a button click, not when the user just leaves the row.
            if (GridViewGroups.DataController.GetListSourceRowIndex(controllerRow) == int.MinValue && GroupEditorButtonClicked)
            {
                // Tells the click handler that the new row has already been saved.
                NewItemRowUpdating = true;
                SaveGroup((GroupRecord)e.Row);
            }
        }

        /// <summary>
        /// Shared by all three button editors; in each of them button 0 is Save, 1 is Copy and 2 is
        /// Delete.
        /// </summary>
        private void RepositoryItemButton1_ButtonClick(object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e)
        {
            // The flag must be set before CloseEditor and UpdateCurrentRow, because committing the
            // new item row raises RowUpdated. RowUpdated then saves the group and sets
            // NewItemRowUpdating.
            GroupEditorButtonClicked = true;
            // CloseEditor posts the typed name into the row, and UpdateCurrentRow commits it,
            // which is what raises RowUpdated for the new item row.
            GridViewGroups.CloseEditor();
            GridViewGroups.UpdateCurrentRow();
            UpdateGridViewView();
            // Skipped after RowUpdated has already saved the new row, so the click does not act on
            // it a second time.
            if (NewItemRowUpdating == false)
            {
                switch (e.Button.Index)
                {
                    case 0:
                        {
                            // Save
                            SaveGroup((GroupRecord)GridViewGroups.GetFocusedRow());
                            break;
                        }

                    case 1:
                        {
                            // Copy
                            var recordToCopy = (GroupRecord)GridViewGroups.GetFocusedRow();
                            // The copy gets a unique name and joins every view that has the source
                            // group.
                            var groupName = recordToCopy.GroupName.GetUniqueName(ProjectGroups.Select(x => x.GroupName));
                            // Views are chosen by the source group's name, so the copy starts with
                            // exactly the same members.
                            ProjectViews.Where(x => x.Groups.Contains(recordToCopy.GroupName)).ForEachValrefen(x => x.AddGroup(groupName));
                            // Adding to the bound list shows the copy as a new row in the groups
                            // grid.
                            ProjectGroups.Add(new(groupName));
                            break;
                        }

                    case 2:
                        {
                            // Delete
                            ProjectViews.ForEachValrefen(x => x.RemoveGroup(((GroupRecord)GridViewGroups.GetFocusedRow()).GroupName));
                            // Removes the record from ProjectGroups through the grid; views no
                            // longer name the group.
                            GridViewGroups.DeleteRow(GridViewGroups.FocusedRowHandle);
                            break;
                        }
                }
            }
            // Redraws the views grid so the GroupsText column shows the changed memberships.
            UpdateGridViewView();
            // Both flags are reset so the next RowUpdated outside a button click does not save.
            NewItemRowUpdating = false;
            GroupEditorButtonClicked = false;
        }

        /// <summary>
        /// Gives the group exactly the views that are selected now.
        /// </summary>
        private void SaveGroup(GroupRecord group)
        {
            // A null record or a null or empty name is ignored.
            if (group?.GroupName.IsNullOrEmpty() == false)
            {
                // Group membership becomes exactly the current selection: selected views gain the
                // group and all other views lose it.
                SelectedViews.ForEachValrefen(x => x.AddGroup(group.GroupName));
                // Except compares views by reference, so a view counts as unselected only if that
                // exact object is not in SelectedViews.
                ProjectViews.Except(SelectedViews).ForEachValrefen(x => x.RemoveGroup(group.GroupName));
            }
        }

        /// <summary>
        /// Applies a committed rename of a group to the views that carried the old name.
        /// </summary>
        private void GridViewGroups_CellValueChanged(object sender, CellValueChangedEventArgs e)
        {
            // Old and new names come from the active editor, because the event arguments carry
            // only the new value.
            var oldValue = GridViewGroups.ActiveEditor.OldEditValue?.ToString();
            var newValue = GridViewGroups.ActiveEditor.EditValue?.ToString();
            if (e.Column.FieldName == nameof(GroupRecord.GroupName))
            {
                // Renaming moves each view from the old name to the new one. The list is fixed
                // first, so changing Groups does not affect which views are visited.
                var viewsToUpdate = ProjectViews.Where(x => x.Groups.Contains(oldValue)).ToList();
                viewsToUpdate.ForEach(x => x.RemoveGroup(oldValue));
                viewsToUpdate.ForEach(x => x.AddGroup(newValue));
                // Both grids are refreshed so view group text and group checkboxes follow the
                // rename.
                UpdateDialog();
            }
        }
        #endregion

        private void GridControlViews_ProcessGridKey(object sender, KeyEventArgs e)
        {
            // Enter moves focus to the next row, or to the previous row with Shift. Marking it
            // handled stops the grid's default Enter handling.
            if (e.KeyCode == Keys.Enter)
            {
                if (e.Modifiers == Keys.Shift)
                    GridViewView.FocusedRowHandle -= 1;
                else
                    GridViewView.FocusedRowHandle += 1;
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same Enter and Shift+Enter row movement as the views grid, applied to the groups grid.
        /// </summary>
        private void GridControlGroups_ProcessGridKey(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                if (e.Modifiers == Keys.Shift)
                    GridViewGroups.FocusedRowHandle -= 1;
                else
                    GridViewGroups.FocusedRowHandle += 1;
                e.Handled = true;
            }
        }

        #region Designer
        /// <summary>
        /// Container released in Dispose; the controls built in InitializeComponent are added to
        /// the form's Controls.
        /// </summary>
        private IContainer components;
        internal GridControl GridControlViews;
        internal GridView GridViewView;
        internal GridColumn columnViewName;
        internal GridColumn columnViewGroups;
        internal GridColumn columnDaylightFunction;
        internal GridControl GridControlViewGroups;
        internal GridView GridViewGroups;
        internal System.Windows.Forms.Panel Panel1;
        internal System.Windows.Forms.RadioButton optCombined;
        internal System.Windows.Forms.RadioButton optIsolated;
        internal System.Windows.Forms.Button btnCalculate;
        internal System.Windows.Forms.Button btnClose;
        internal GridColumn ColumnGroupName;
        private DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit RepositoryItemButton1;
        private DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit btnSaveCopyRemove;
        internal DevExpress.XtraEditors.Repository.RepositoryItemComboBox DaylightFuntionEdit;
        internal ValrefenUI.ValrefenHelpButton btnHelp;
        internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit btnCopyRemove;
        internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit btnSave;
        internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit btnDisabled;

        /// <summary>
        /// Disposes the components container only when called with disposing true, then defers to
        /// the base form.
        /// </summary>
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds both grids, their columns and the four group button editors, and hooks up every
        /// handler above; Calculate closes the dialog with OK and Close with Abort.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            EditorButtonImageOptions EditorButtonImageOptions1 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject1 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject2 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject3 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject4 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions2 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject5 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject6 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject7 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject8 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions3 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject9 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject10 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject11 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject12 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions4 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject13 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject14 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject15 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject16 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions5 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject17 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject18 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject19 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject20 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions6 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject21 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject22 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject23 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject24 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions7 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject25 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject26 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject27 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject28 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions8 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject29 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject30 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject31 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject32 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions9 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject33 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject34 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject35 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject36 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions10 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject37 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject38 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject39 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject40 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions11 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject41 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject42 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject43 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject44 = new SerializableAppearanceObject();
            EditorButtonImageOptions EditorButtonImageOptions12 = new EditorButtonImageOptions();
            SerializableAppearanceObject SerializableAppearanceObject45 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject46 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject47 = new SerializableAppearanceObject();
            SerializableAppearanceObject SerializableAppearanceObject48 = new SerializableAppearanceObject();
            GridControlViews = new GridControl();
            GridControlViews.ProcessGridKey += new KeyEventHandler(GridControlViews_ProcessGridKey);
            GridViewView = new GridView();
            GridViewView.SelectionChanged += new DevExpress.Data.SelectionChangedEventHandler(GridViewView_SelectionChanged);
            GridViewView.CellValueChanging += new CellValueChangedEventHandler(GridViewView_CellValueChanging);
            columnViewName = new GridColumn();
            columnViewGroups = new GridColumn();
            columnDaylightFunction = new GridColumn();
            DaylightFuntionEdit = new DevExpress.XtraEditors.Repository.RepositoryItemComboBox();
            GridControlViewGroups = new GridControl();
            GridControlViewGroups.ProcessGridKey += new KeyEventHandler(GridControlGroups_ProcessGridKey);
            GridViewGroups = new GridView();
            GridViewGroups.SelectionChanged += new DevExpress.Data.SelectionChangedEventHandler(GridViewGroups_SelectionChanged);
            GridViewGroups.CustomDrawCell += new RowCellCustomDrawEventHandler(GridViewGroups_CustomDrawCell);
            GridViewGroups.ValidatingEditor += new BaseContainerValidateEditorEventHandler(GridViewGroups_ValidatingEditor);
            GridViewGroups.CustomRowCellEdit += new CustomRowCellEditEventHandler(GridViewGroups_CustomRowCellEdit);
            GridViewGroups.CustomRowCellEditForEditing += new CustomRowCellEditEventHandler(GridViewGroups_CustomRowCellEditForEditing);
            GridViewGroups.RowUpdated += new RowObjectEventHandler(GridViewGroups_RowUpdated);
            GridViewGroups.CellValueChanged += new CellValueChangedEventHandler(GridViewGroups_CellValueChanged);
            ColumnGroupName = new GridColumn();
            btnSaveCopyRemove = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            btnSaveCopyRemove.ButtonClick += new ButtonPressedEventHandler(RepositoryItemButton1_ButtonClick);
            btnCopyRemove = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            btnCopyRemove.ButtonClick += new ButtonPressedEventHandler(RepositoryItemButton1_ButtonClick);
            btnSave = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            btnSave.ButtonClick += new ButtonPressedEventHandler(RepositoryItemButton1_ButtonClick);
            btnDisabled = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            Panel1 = new System.Windows.Forms.Panel();
            optCombined = new System.Windows.Forms.RadioButton();
            optIsolated = new System.Windows.Forms.RadioButton();
            btnCalculate = new System.Windows.Forms.Button();
            btnClose = new System.Windows.Forms.Button();
            btnHelp = new ValrefenUI.ValrefenHelpButton();
            ((ISupportInitialize)GridControlViews).BeginInit();
            ((ISupportInitialize)GridViewView).BeginInit();
            ((ISupportInitialize)DaylightFuntionEdit).BeginInit();
            ((ISupportInitialize)GridControlViewGroups).BeginInit();
            ((ISupportInitialize)GridViewGroups).BeginInit();
            ((ISupportInitialize)btnSaveCopyRemove).BeginInit();
            ((ISupportInitialize)btnCopyRemove).BeginInit();
            ((ISupportInitialize)btnSave).BeginInit();
            ((ISupportInitialize)btnDisabled).BeginInit();
            Panel1.SuspendLayout();
            SuspendLayout();
            //
            // GridControlViews
            //
            GridControlViews.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            GridControlViews.Location = new System.Drawing.Point(12, 12);
            GridControlViews.LookAndFeel.SkinName = "Office 2010 Silver";
            GridControlViews.LookAndFeel.UseDefaultLookAndFeel = false;
            GridControlViews.MainView = GridViewView;
            GridControlViews.Name = "GridControlViews";
            GridControlViews.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] { DaylightFuntionEdit });
            GridControlViews.Size = new System.Drawing.Size(503, 687);
            GridControlViews.TabIndex = 0;
            GridControlViews.ViewCollection.AddRange(new BaseView[] { GridViewView });
            //
            // GridViewView
            //
            GridViewView.ColumnPanelRowHeight = 40;
            GridViewView.Columns.AddRange(new GridColumn[] { columnViewName, columnViewGroups, columnDaylightFunction });
            GridViewView.FocusRectStyle = DrawFocusRectStyle.RowFocus;
            GridViewView.GridControl = GridControlViews;
            GridViewView.Name = "GridViewView";
            GridViewView.OptionsSelection.CheckBoxSelectorColumnWidth = 40;
            GridViewView.OptionsSelection.MultiSelect = true;
            GridViewView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect;
            GridViewView.OptionsView.ShowDetailButtons = false;
            GridViewView.OptionsView.ShowGroupPanel = false;
            //
            // columnViewName
            //
            columnViewName.Caption = "View";
            columnViewName.FieldName = "ViewName";
            columnViewName.Name = "columnViewName";
            columnViewName.Visible = true;
            columnViewName.VisibleIndex = 1;
            columnViewName.Width = 200;
            //
            // columnViewGroups
            //
            columnViewGroups.Caption = "View Groups";
            columnViewGroups.FieldName = "GroupsText";
            columnViewGroups.Name = "columnViewGroups";
            columnViewGroups.OptionsColumn.AllowEdit = false;
            columnViewGroups.OptionsColumn.ReadOnly = true;
            columnViewGroups.Visible = true;
            columnViewGroups.VisibleIndex = 2;
            columnViewGroups.Width = 150;
            //
            // columnDaylightFunction
            //
            columnDaylightFunction.AppearanceHeader.Options.UseTextOptions = true;
            columnDaylightFunction.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center;
            columnDaylightFunction.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            columnDaylightFunction.Caption = "Daylight Function";
            columnDaylightFunction.FieldName = "DaylightFunctionForm";
            columnDaylightFunction.Name = "columnDaylightFunction";
            columnDaylightFunction.ShowButtonMode = ShowButtonModeEnum.ShowForFocusedCell;
            columnDaylightFunction.Visible = true;
            columnDaylightFunction.VisibleIndex = 3;
            columnDaylightFunction.Width = 95;
            //
            // DaylightFuntionEdit
            //
            DaylightFuntionEdit.Appearance.Options.UseTextOptions = true;
            DaylightFuntionEdit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            DaylightFuntionEdit.AutoHeight = false;
            DaylightFuntionEdit.Buttons.AddRange(new EditorButton[] { new EditorButton(ButtonPredefines.Combo) });
            DaylightFuntionEdit.Name = "DaylightFuntionEdit";
            //
            // GridControlViewGroups
            //
            GridControlViewGroups.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            GridControlViewGroups.Location = new System.Drawing.Point(530, 12);
            GridControlViewGroups.LookAndFeel.SkinName = "Office 2010 Silver";
            GridControlViewGroups.LookAndFeel.UseDefaultLookAndFeel = false;
            GridControlViewGroups.MainView = GridViewGroups;
            GridControlViewGroups.Margin = new System.Windows.Forms.Padding(12, 3, 3, 3);
            GridControlViewGroups.Name = "GridControlViewGroups";
            GridControlViewGroups.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] { btnSaveCopyRemove, btnCopyRemove, btnSave, btnDisabled });
            GridControlViewGroups.Size = new System.Drawing.Size(342, 562);
            GridControlViewGroups.TabIndex = 1;
            GridControlViewGroups.ViewCollection.AddRange(new BaseView[] { GridViewGroups });
            //
            // GridViewGroups
            //
            GridViewGroups.ColumnPanelRowHeight = 40;
            GridViewGroups.Columns.AddRange(new GridColumn[] { ColumnGroupName });
            GridViewGroups.FocusRectStyle = DrawFocusRectStyle.RowFocus;
            GridViewGroups.GridControl = GridControlViewGroups;
            GridViewGroups.Name = "GridViewGroups";
            GridViewGroups.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseDown;
            GridViewGroups.OptionsSelection.CheckBoxSelectorColumnWidth = 40;
            GridViewGroups.OptionsSelection.MultiSelect = true;
            GridViewGroups.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect;
            GridViewGroups.OptionsSelection.UseIndicatorForSelection = false;
            GridViewGroups.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom;
            GridViewGroups.OptionsView.ShowButtonMode = ShowButtonModeEnum.ShowAlways;
            GridViewGroups.OptionsView.ShowGroupPanel = false;
            //
            // ColumnGroupName
            //
            ColumnGroupName.Caption = "View Group";
            ColumnGroupName.ColumnEdit = btnSaveCopyRemove;
            ColumnGroupName.FieldName = "GroupName";
            ColumnGroupName.Name = "ColumnGroupName";
            ColumnGroupName.ShowButtonMode = ShowButtonModeEnum.ShowAlways;
            ColumnGroupName.Visible = true;
            ColumnGroupName.VisibleIndex = 1;
            //
            // btnSaveCopyRemove
            //
            btnSaveCopyRemove.AutoHeight = false;
            EditorButtonImageOptions1.Image = Properties.Resources.SaveItem;
            EditorButtonImageOptions2.Image = Properties.Resources.CopyItem;
            EditorButtonImageOptions3.Image = Properties.Resources.RemoveItem;
            btnSaveCopyRemove.Buttons.AddRange(new EditorButton[] {
                new EditorButton(ButtonPredefines.Glyph, "", -1, true, true, false, EditorButtonImageOptions1, new KeyShortcut(Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject4, "Save", null, null, ToolTipAnchor.Default),
                new EditorButton(ButtonPredefines.Glyph, "", -1, true, true, false, EditorButtonImageOptions2, new KeyShortcut(Keys.None), SerializableAppearanceObject5, SerializableAppearanceObject6, SerializableAppearanceObject7, SerializableAppearanceObject8, "Copy", null, null, ToolTipAnchor.Default),
                new EditorButton(ButtonPredefines.Glyph, "", -1, true, true, false, EditorButtonImageOptions3, new KeyShortcut(Keys.None), SerializableAppearanceObject9, SerializableAppearanceObject10, SerializableAppearanceObject11, SerializableAppearanceObject12, "Delete", null, null, ToolTipAnchor.Default) });
            btnSaveCopyRemove.Name = "btnSaveCopyRemove";
            //
            // btnCopyRemove
            //
            btnCopyRemove.AutoHeight = false;
            EditorButtonImageOptions4.Image = Properties.Resources.SaveItem;
            EditorButtonImageOptions5.Image = Properties.Resources.CopyItem;
            EditorButtonImageOptions6.Image = Properties.Resources.RemoveItem;
            btnCopyRemove.Buttons.AddRange(new EditorButton[] {
                new EditorButton(ButtonPredefines.Glyph, "", -1, false, true, false, EditorButtonImageOptions4, new KeyShortcut(Keys.None), SerializableAppearanceObject13, SerializableAppearanceObject14, SerializableAppearanceObject15, SerializableAppearanceObject16, "", null, null, ToolTipAnchor.Default),
                new EditorButton(ButtonPredefines.Glyph, "", -1, true, true, false, EditorButtonImageOptions5, new KeyShortcut(Keys.None), SerializableAppearanceObject17, SerializableAppearanceObject18, SerializableAppearanceObject19, SerializableAppearanceObject20, "Copy", null, null, ToolTipAnchor.Default),
                new EditorButton(ButtonPredefines.Glyph, "", -1, true, true, false, EditorButtonImageOptions6, new KeyShortcut(Keys.None), SerializableAppearanceObject21, SerializableAppearanceObject22, SerializableAppearanceObject23, SerializableAppearanceObject24, "Delete", null, null, ToolTipAnchor.Default) });
            btnCopyRemove.Name = "btnCopyRemove";
            //
            // btnSave
            //
            btnSave.AutoHeight = false;
            EditorButtonImageOptions7.Image = Properties.Resources.SaveItem;
            EditorButtonImageOptions8.Image = Properties.Resources.CopyItem;
            EditorButtonImageOptions9.Image = Properties.Resources.RemoveItem;
            btnSave.Buttons.AddRange(new EditorButton[] {
                new EditorButton(ButtonPredefines.Glyph, "", -1, true, true, false, EditorButtonImageOptions7, new KeyShortcut(Keys.None), SerializableAppearanceObject25, SerializableAppearanceObject26, SerializableAppearanceObject27, SerializableAppearanceObject28, "Save", null, null, ToolTipAnchor.Default),
                new EditorButton(ButtonPredefines.Glyph, "", -1, false, true, false, EditorButtonImageOptions8, new KeyShortcut(Keys.None), SerializableAppearanceObject29, SerializableAppearanceObject30, SerializableAppearanceObject31, SerializableAppearanceObject32, "", null, null, ToolTipAnchor.Default),
                new EditorButton(ButtonPredefines.Glyph, "", -1, false, true, false, EditorButtonImageOptions9, new KeyShortcut(Keys.None), SerializableAppearanceObject33, SerializableAppearanceObject34, SerializableAppearanceObject35, SerializableAppearanceObject36, "", null, null, ToolTipAnchor.Default) });
            btnSave.Name = "btnSave";
            //
            // btnDisabled
            //
            btnDisabled.AutoHeight = false;
            EditorButtonImageOptions10.Image = Properties.Resources.SaveItem;
            EditorButtonImageOptions11.Image = Properties.Resources.CopyItem;
            EditorButtonImageOptions12.Image = Properties.Resources.RemoveItem;
            btnDisabled.Buttons.AddRange(new EditorButton[] {
                new EditorButton(ButtonPredefines.Glyph, "", -1, false, true, false, EditorButtonImageOptions10, new KeyShortcut(Keys.None), SerializableAppearanceObject37, SerializableAppearanceObject38, SerializableAppearanceObject39, SerializableAppearanceObject40, "", null, null, ToolTipAnchor.Default),
                new EditorButton(ButtonPredefines.Glyph, "", -1, false, true, false, EditorButtonImageOptions11, new KeyShortcut(Keys.None), SerializableAppearanceObject41, SerializableAppearanceObject42, SerializableAppearanceObject43, SerializableAppearanceObject44, "", null, null, ToolTipAnchor.Default),
                new EditorButton(ButtonPredefines.Glyph, "", -1, false, true, false, EditorButtonImageOptions12, new KeyShortcut(Keys.None), SerializableAppearanceObject45, SerializableAppearanceObject46, SerializableAppearanceObject47, SerializableAppearanceObject48, "", null, null, ToolTipAnchor.Default) });
            btnDisabled.Name = "btnDisabled";
            //
            // Panel1
            //
            Panel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            Panel1.Controls.Add(optCombined);
            Panel1.Controls.Add(optIsolated);
            Panel1.Location = new System.Drawing.Point(687, 589);
            Panel1.Margin = new System.Windows.Forms.Padding(3, 12, 9, 3);
            Panel1.Name = "Panel1";
            Panel1.Size = new System.Drawing.Size(185, 68);
            Panel1.TabIndex = 4;
            //
            // optCombined
            //
            optCombined.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            optCombined.AutoSize = true;
            optCombined.Checked = true;
            optCombined.Location = new System.Drawing.Point(12, 37);
            optCombined.Margin = new System.Windows.Forms.Padding(12, 0, 12, 12);
            optCombined.Name = "optCombined";
            optCombined.Size = new System.Drawing.Size(66, 17);
            optCombined.TabIndex = 1;
            optCombined.TabStop = true;
            optCombined.Text = "Combine";
            optCombined.UseVisualStyleBackColor = true;
            //
            // optIsolated
            //
            optIsolated.AutoSize = true;
            optIsolated.Location = new System.Drawing.Point(12, 12);
            optIsolated.Margin = new System.Windows.Forms.Padding(12);
            optIsolated.Name = "optIsolated";
            optIsolated.Size = new System.Drawing.Size(56, 17);
            optIsolated.TabIndex = 0;
            optIsolated.TabStop = true;
            optIsolated.Text = "Isolate";
            optIsolated.UseVisualStyleBackColor = true;
            //
            // btnCalculate
            //
            btnCalculate.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCalculate.DialogResult = System.Windows.Forms.DialogResult.OK;
            btnCalculate.Location = new System.Drawing.Point(687, 676);
            btnCalculate.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            btnCalculate.Name = "btnCalculate";
            btnCalculate.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            btnCalculate.Size = new System.Drawing.Size(75, 23);
            btnCalculate.TabIndex = 6;
            btnCalculate.Text = "Calculate";
            btnCalculate.UseVisualStyleBackColor = true;
            //
            // btnClose
            //
            btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnClose.DialogResult = System.Windows.Forms.DialogResult.Abort;
            btnClose.Location = new System.Drawing.Point(768, 676);
            btnClose.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            btnClose.Name = "btnClose";
            btnClose.Size = new System.Drawing.Size(75, 23);
            btnClose.TabIndex = 7;
            btnClose.Text = "Close";
            btnClose.UseVisualStyleBackColor = true;
            //
            // btnHelp
            //
            btnHelp.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnHelp.AutoSize = true;
            btnHelp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            btnHelp.BackColor = System.Drawing.Color.Transparent;
            btnHelp.Location = new System.Drawing.Point(849, 676);
            btnHelp.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
            btnHelp.Name = "btnHelp";
            btnHelp.ShowParentFormHelp = true;
            btnHelp.Size = new System.Drawing.Size(23, 23);
            btnHelp.TabIndex = 28;
            //
            // CalculateViewsForm
            //
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(884, 711);
            Controls.Add(btnHelp);
            Controls.Add(btnClose);
            Controls.Add(btnCalculate);
            Controls.Add(Panel1);
            Controls.Add(GridControlViewGroups);
            Controls.Add(GridControlViews);
            MinimumSize = new System.Drawing.Size(750, 350);
            Name = "CalculateViewsForm";
            ShowIcon = false;
            Text = "Calculate Views";
            ((ISupportInitialize)GridControlViews).EndInit();
            ((ISupportInitialize)GridViewView).EndInit();
            ((ISupportInitialize)DaylightFuntionEdit).EndInit();
            ((ISupportInitialize)GridControlViewGroups).EndInit();
            ((ISupportInitialize)GridViewGroups).EndInit();
            ((ISupportInitialize)btnSaveCopyRemove).EndInit();
            ((ISupportInitialize)btnCopyRemove).EndInit();
            ((ISupportInitialize)btnSave).EndInit();
            ((ISupportInitialize)btnDisabled).EndInit();
            Panel1.ResumeLayout(false);
            Panel1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
        #endregion
    }
}
