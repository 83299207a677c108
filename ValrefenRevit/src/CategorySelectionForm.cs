/*
 * Shows every project category as a row in a grid with a tick box, pre-ticks any ids passed in,
 * groups rows by category type and sorts them by name. The grid is bound straight to
 * CategoryElements, so ticks are written into those objects and callers read IsTarget there once
 * the dialog closes through OK or Cancel. Selecting two or more rows starts a multi-edit: the
 * captured rows stay highlighted, and toggling one tick box copies its value to all of them. A
 * plain click on a row body ends the multi-edit, and the next selection change captures a fresh
 * set.
 */
#pragma warning disable IDE1006, CS0169, CS0162, CS0219

using Autodesk.Revit.DB;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using Valrefen.Core;
using Valrefen.Revit.My.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;

namespace Valrefen.Revit
{
    /// <summary>
    /// Dialog listing every project category with a tick box; the tick means target, or mask when
    /// opened in mask mode, and callers read the result back from CategoryElements.
    /// </summary>
    [SupportedOSPlatform("windows")]
    [DesignerGenerated()]
    public class CategorySelectionForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// This is the same list instance the grid is bound to, so it reflects every edit made in
        /// the grid without any copy-back step.
        /// </summary>
        public List<CategoryElement> CategoryElements;

        /// <summary>
        /// Set by MultipleEditSelectionChanged and cleared by MultipleEditMouseDown. While it is
        /// true, SelectedObjects is not recaptured.
        /// </summary>
        private bool MultipleEdit;

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Holds the rows captured at the last selection change outside a multi-edit. RowStyle uses
        /// it for painting and ApplyMultipleEditValue uses it as the set of rows to change.
        /// </summary>
        private HashSet<object> SelectedObjects = new HashSet<object>();

        /// <summary>
        /// Same as the full constructor with no categories pre-ticked.
        /// </summary>
        public CategorySelectionForm(string title, Document doc, bool maskMode) : this(title, doc, null, maskMode)
        {
        }

        public CategorySelectionForm(string title, Document doc, HashSet<ElementId> targetCategoryIds, bool maskMode)
        {
            InitializeComponent();
            Icon = Icon.FromHandle(Images.EditCalcPointsCommand_Large.GetHicon());

            // Each category returned here becomes exactly one row; nothing is filtered out
            // afterwards.
            var categories = doc.GetProjectCategories(false);
            List<CategoryElement> categoriesWithOptions = new List<CategoryElement>();
            foreach (var cat in categories)
            {
                CategoryElement categoryElement = new CategoryElement();
                categoryElement.Category = cat;
                categoryElement.CategoryType = cat.ElumToolsCategoryType(false);
                // A null targetCategoryIds is treated as an empty set, so every row starts
                // unticked.
                if (targetCategoryIds.EmptyIfNullValrefen().Contains(cat.Id))
                {
                    categoryElement.IsTarget = true;
                }
                categoriesWithOptions.Add(categoryElement);
            }

            this.Text = title;
            if (maskMode)
            {
                // Only the caption changes in mask mode; the column stays bound to IsTarget, so
                // callers read mask choices from IsTarget as well.
                GridColumnIsTarget.Caption = "Mask";
            }

            CategoryElements = categoriesWithOptions;
            GridControl1.DataSource = CategoryElements;
            // Grouping by category type must happen after the data source is bound, since the
            // columns only resolve against CategoryElement once data is attached.
            CategoryTypeColumn.Group();
            CategoryTypeColumn.SortMode = ColumnSortMode.Value;
            CategoryTypeColumn.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending;
            // Columns[1] is the category name column, so rows are sorted by name within each type
            // group.
            GridView1.Columns[1].SortOrder = DevExpress.Data.ColumnSortOrder.Ascending;
            // Without this, the grouped rows would start collapsed under their category type
            // headers.
            GridView1.ExpandAllGroups();
        }

        private void View1_RowStyle(object sender, RowStyleEventArgs e)
        {
            MultipleEditSelectedRowStyle(e);
        }

        private void View1_SelectionChanged(object sender, DevExpress.Data.SelectionChangedEventArgs e)
        {
            MultipleEditSelectionChanged();
        }

        private void View1_MouseDown(object sender, MouseEventArgs e)
        {
            MultipleEditMouseDown(e);
        }

        /// <summary>
        /// RepositoryItemCheckEdit1 is the editor of the IsTarget column, so this fires on each
        /// tick box toggle in that column and on no other column.
        /// </summary>
        private void PostEditor_EditValueChanged(object sender, EventArgs e)
        {
            MultipleEditPostEditorEditValueChangedExtracted(sender);
        }

        /// <summary>
        /// Order matters: the value is copied to the other selected rows before PostEditor commits
        /// the focused row, and the refresh afterwards repaints the rows changed behind the grid's
        /// back.
        /// </summary>
        private void MultipleEditPostEditorEditValueChangedExtracted(object sender)
        {
            if (MultipleEdit)
            {
                var view = GridView1;
                // The focused row is passed for context only; the value is applied to every object
                // in SelectedObjects, which includes the focused row.
                ApplyMultipleEdit((BaseEdit)sender, view.FocusedColumn, (CategoryElement)view.GetRow(view.FocusedRowHandle));
            }

            GridView1.PostEditor();

            if (MultipleEdit)
            {
                GridControl1.RefreshDataSource();
            }
        }

        /// <summary>
        /// Only the target/mask column supports multi-row editing; edits in other columns reach
        /// just the focused row.
        /// </summary>
        private void ApplyMultipleEdit(BaseEdit editor, GridColumn column, CategoryElement info)
        {
            try
            {
                if (column.Equals(GridColumnIsTarget))
                {
                    // For example, with three rows captured and one of them ticked, the box's
                    // value converts to true, and all three rows get IsTarget true before
                    // PostEditor commits the focused one.
                    ApplyMultipleEditValue(x => x.IsTarget = Conversions.ToBoolean(editor.EditValue));
                }

            }
            catch (Exception ex)
            {
                // The message reads editor.EditValue, so a null value would throw inside this
                // catch block.
                ex.Log("Could not apply multiple edit:" + Environment.NewLine + column.Name + Environment.NewLine + editor.EditValue.ToString() + Environment.NewLine + editor.EditValue.GetType().ToString());
            }
        }

        /// <summary>
        /// Items that are not a CategoryElement reach the action as null.
        /// </summary>
        private void ApplyMultipleEditValue(Action<CategoryElement> action)
        {
            foreach (var item in SelectedObjects)
            {
                action(item as CategoryElement);
            }
        }

        /// <summary>
        /// Rows captured for multi-edit are painted black on white; HighPriority lets this override
        /// the even/odd row colours set in the designer.
        /// </summary>
        private void MultipleEditSelectedRowStyle(RowStyleEventArgs e)
        {
            var view = GridView1;
            CategoryElement info = view.GetRow(e.RowHandle) as CategoryElement;
            if (info != null && SelectedObjects.Contains(info))
            {
                e.HighPriority = true;
                e.Appearance.BackColor = System.Drawing.Color.Black;
                e.Appearance.ForeColor = System.Drawing.Color.White;
            }
        }

        /// <summary>
        /// While MultipleEdit is on, the captured set is frozen, so clicking a check box, which can
        /// change the grid selection, does not drop the other rows from the edit.
        /// </summary>
        private void MultipleEditSelectionChanged()
        {
            var view = GridView1;
            if (!MultipleEdit)
            {
                // Clearing before refilling makes the set mirror the current grid selection.
                // GetRow on a selected group row does not yield a CategoryElement, so group rows
                // are skipped by the null check.
                SelectedObjects.Clear();
                foreach (var i in view.GetSelectedRows())
                {
                    CategoryElement info = view.GetRow(i) as CategoryElement;
                    if (info != null)
                    {
                        SelectedObjects.Add(info);
                    }
                }

                // The refresh makes RowStyle run again, so the black-on-white highlight follows
                // the newly captured set.
                GridControl1.RefreshDataSource();
            }

            // MultipleEdit turns on only once two or more rows are selected and stays on until a
            // plain row click clears it.
            if (view.SelectedRowsCount > 1)
            {
                MultipleEdit = true;
            }
        }

        /// <summary>
        /// A click on the row body, not on a cell editor, ends the multi-edit, so the next
        /// selection change recaptures the rows.
        /// </summary>
        private void MultipleEditMouseDown(MouseEventArgs e)
        {
            // Hit info separates the row body from the check box cell. A click in the IsTarget
            // cell hits that cell rather than the row body, so it keeps the multi-edit running.
            var hi = GridView1.CalcHitInfo(e.Location);
            if (hi.InRow && hi.HitTest == DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitTest.Row)
            {
                MultipleEdit = false;
            }
        }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Besides layout, this wires the grid's RowStyle, SelectionChanged and MouseDown events
        /// and the check editor's EditValueChanged to the handlers above. It also turns on
        /// MultiSelect, which the multi-edit needs, and disables the focused-row appearance so that
        /// only RowStyle marks the captured rows.
        /// </summary>
        [DebuggerStepThrough]
        void InitializeComponent()
        {
            GridControl1 = new DevExpress.XtraGrid.GridControl();
            GridView1 = new GridView();
            GridView1.RowStyle += View1_RowStyle;
            GridView1.SelectionChanged += View1_SelectionChanged;
            GridView1.MouseDown += View1_MouseDown;
            GridColumnIsTarget = new GridColumn();
            RepositoryItemCheckEdit1 = new RepositoryItemCheckEdit();
            RepositoryItemCheckEdit1.EditValueChanged += PostEditor_EditValueChanged;
            GridColumnCategoryName = new GridColumn();
            CategoryTypeColumn = new GridColumn();
            btnCancel = new Button();
            btnOk = new Button();
            ((System.ComponentModel.ISupportInitialize)GridControl1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)GridView1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)RepositoryItemCheckEdit1).BeginInit();
            SuspendLayout();
            // 
            // GridControl1
            // 
            GridControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            GridControl1.Location = new System.Drawing.Point(0, 0);
            GridControl1.MainView = GridView1;
            GridControl1.Name = "GridControl1";
            GridControl1.RepositoryItems.AddRange(new RepositoryItem[] {
            RepositoryItemCheckEdit1});
            GridControl1.Size = new System.Drawing.Size(572, 714);
            GridControl1.TabIndex = 0;
            GridControl1.ViewCollection.AddRange(new BaseView[] {
            GridView1});
            // 
            // GridView1
            // 
            GridView1.Appearance.ColumnFilterButton.BackColor = System.Drawing.Color.DarkGray;
            GridView1.Appearance.ColumnFilterButton.BorderColor = System.Drawing.Color.DarkGray;
            GridView1.Appearance.ColumnFilterButton.ForeColor = System.Drawing.Color.DimGray;
            GridView1.Appearance.ColumnFilterButton.Options.UseBackColor = true;
            GridView1.Appearance.ColumnFilterButton.Options.UseBorderColor = true;
            GridView1.Appearance.ColumnFilterButton.Options.UseForeColor = true;
            GridView1.Appearance.ColumnFilterButtonActive.BackColor = System.Drawing.Color.DarkGray;
            GridView1.Appearance.ColumnFilterButtonActive.BorderColor = System.Drawing.Color.DarkGray;
            GridView1.Appearance.ColumnFilterButtonActive.ForeColor = System.Drawing.Color.Gainsboro;
            GridView1.Appearance.ColumnFilterButtonActive.Options.UseBackColor = true;
            GridView1.Appearance.ColumnFilterButtonActive.Options.UseBorderColor = true;
            GridView1.Appearance.ColumnFilterButtonActive.Options.UseForeColor = true;
            GridView1.Appearance.Empty.BackColor = System.Drawing.Color.DimGray;
            GridView1.Appearance.Empty.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal;
            GridView1.Appearance.Empty.Options.UseBackColor = true;
            GridView1.Appearance.EvenRow.BackColor = System.Drawing.Color.WhiteSmoke;
            GridView1.Appearance.EvenRow.Options.UseBackColor = true;
            GridView1.Appearance.FilterCloseButton.BackColor = System.Drawing.Color.Gray;
            GridView1.Appearance.FilterCloseButton.BorderColor = System.Drawing.Color.Gray;
            GridView1.Appearance.FilterCloseButton.Options.UseBackColor = true;
            GridView1.Appearance.FilterCloseButton.Options.UseBorderColor = true;
            GridView1.Appearance.FilterPanel.BackColor = System.Drawing.Color.Gray;
            GridView1.Appearance.FilterPanel.ForeColor = System.Drawing.Color.Black;
            GridView1.Appearance.FilterPanel.Options.UseBackColor = true;
            GridView1.Appearance.FilterPanel.Options.UseForeColor = true;
            GridView1.Appearance.FocusedRow.BackColor = System.Drawing.Color.Black;
            GridView1.Appearance.FocusedRow.ForeColor = System.Drawing.Color.White;
            GridView1.Appearance.FocusedRow.Options.UseBackColor = true;
            GridView1.Appearance.FocusedRow.Options.UseForeColor = true;
            GridView1.Appearance.FooterPanel.BackColor = System.Drawing.Color.DarkGray;
            GridView1.Appearance.FooterPanel.BorderColor = System.Drawing.Color.DarkGray;
            GridView1.Appearance.FooterPanel.Options.UseBackColor = true;
            GridView1.Appearance.FooterPanel.Options.UseBorderColor = true;
            GridView1.Appearance.GroupButton.BackColor = System.Drawing.Color.Silver;
            GridView1.Appearance.GroupButton.BorderColor = System.Drawing.Color.Silver;
            GridView1.Appearance.GroupButton.Options.UseBackColor = true;
            GridView1.Appearance.GroupButton.Options.UseBorderColor = true;
            GridView1.Appearance.GroupFooter.BackColor = System.Drawing.Color.Silver;
            GridView1.Appearance.GroupFooter.BorderColor = System.Drawing.Color.Silver;
            GridView1.Appearance.GroupFooter.Options.UseBackColor = true;
            GridView1.Appearance.GroupFooter.Options.UseBorderColor = true;
            GridView1.Appearance.GroupPanel.BackColor = System.Drawing.Color.DimGray;
            GridView1.Appearance.GroupPanel.ForeColor = System.Drawing.Color.White;
            GridView1.Appearance.GroupPanel.Options.UseBackColor = true;
            GridView1.Appearance.GroupPanel.Options.UseForeColor = true;
            GridView1.Appearance.GroupRow.BackColor = System.Drawing.Color.Silver;
            GridView1.Appearance.GroupRow.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
            GridView1.Appearance.GroupRow.Options.UseBackColor = true;
            GridView1.Appearance.GroupRow.Options.UseFont = true;
            GridView1.Appearance.HeaderPanel.BackColor = System.Drawing.Color.DarkGray;
            GridView1.Appearance.HeaderPanel.BorderColor = System.Drawing.Color.DarkGray;
            GridView1.Appearance.HeaderPanel.Options.UseBackColor = true;
            GridView1.Appearance.HeaderPanel.Options.UseBorderColor = true;
            GridView1.Appearance.HideSelectionRow.BackColor = System.Drawing.Color.LightSlateGray;
            GridView1.Appearance.HideSelectionRow.Options.UseBackColor = true;
            GridView1.Appearance.HorzLine.BackColor = System.Drawing.Color.LightGray;
            GridView1.Appearance.HorzLine.Options.UseBackColor = true;
            GridView1.Appearance.OddRow.BackColor = System.Drawing.Color.White;
            GridView1.Appearance.OddRow.Options.UseBackColor = true;
            GridView1.Appearance.Preview.BackColor = System.Drawing.Color.Gainsboro;
            GridView1.Appearance.Preview.ForeColor = System.Drawing.Color.DimGray;
            GridView1.Appearance.Preview.Options.UseBackColor = true;
            GridView1.Appearance.Preview.Options.UseForeColor = true;
            GridView1.Appearance.Row.BackColor = System.Drawing.Color.White;
            GridView1.Appearance.Row.Options.UseBackColor = true;
            GridView1.Appearance.RowSeparator.BackColor = System.Drawing.Color.DimGray;
            GridView1.Appearance.RowSeparator.Options.UseBackColor = true;
            GridView1.Appearance.SelectedRow.BackColor = System.Drawing.Color.DimGray;
            GridView1.Appearance.SelectedRow.Options.UseBackColor = true;
            GridView1.Appearance.VertLine.BackColor = System.Drawing.Color.LightGray;
            GridView1.Appearance.VertLine.Options.UseBackColor = true;
            GridView1.Columns.AddRange(new GridColumn[] {
            GridColumnIsTarget,
            GridColumnCategoryName,
            CategoryTypeColumn});
            GridView1.GridControl = GridControl1;
            GridView1.Name = "GridView1";
            GridView1.OptionsSelection.EnableAppearanceFocusedRow = false;
            GridView1.OptionsSelection.MultiSelect = true;
            GridView1.OptionsView.ShowAutoFilterRow = true;
            GridView1.OptionsView.ShowGroupPanel = false;
            GridView1.ScrollStyle = DevExpress.XtraGrid.Views.Grid.ScrollStyleFlags.None;
            GridView1.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always;
            // 
            // GridColumnIsTarget
            // 
            GridColumnIsTarget.Caption = "Target";
            GridColumnIsTarget.ColumnEdit = RepositoryItemCheckEdit1;
            GridColumnIsTarget.FieldName = "IsTarget";
            GridColumnIsTarget.Name = "GridColumnIsTarget";
            GridColumnIsTarget.Visible = true;
            GridColumnIsTarget.VisibleIndex = 0;
            // 
            // RepositoryItemCheckEdit1
            // 
            RepositoryItemCheckEdit1.AutoHeight = false;
            RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1";
            // 
            // GridColumnCategoryName
            // 
            GridColumnCategoryName.Caption = "Category";
            GridColumnCategoryName.FieldName = "CategoryName";
            GridColumnCategoryName.Name = "GridColumnCategoryName";
            GridColumnCategoryName.OptionsColumn.AllowEdit = false;
            GridColumnCategoryName.Visible = true;
            GridColumnCategoryName.VisibleIndex = 1;
            GridColumnCategoryName.Width = 346;
            // 
            // CategoryTypeColumn
            // 
            CategoryTypeColumn.Caption = "Category Type";
            CategoryTypeColumn.FieldName = "CategoryType";
            CategoryTypeColumn.Name = "CategoryTypeColumn";
            CategoryTypeColumn.Visible = true;
            CategoryTypeColumn.VisibleIndex = 2;
            CategoryTypeColumn.Width = 116;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            btnCancel.Location = new System.Drawing.Point(497, 726);
            btnCancel.Margin = new Padding(3, 9, 3, 3);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 9;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOk
            // 
            btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            btnOk.Location = new System.Drawing.Point(416, 726);
            btnOk.Margin = new Padding(3, 9, 3, 3);
            btnOk.Name = "btnOk";
            btnOk.Size = new System.Drawing.Size(75, 23);
            btnOk.TabIndex = 8;
            btnOk.Text = "OK";
            btnOk.UseVisualStyleBackColor = true;
            // 
            // CategorySelectionForm
            // 
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(584, 761);
            Controls.Add(btnCancel);
            Controls.Add(btnOk);
            Controls.Add(GridControl1);
            Name = "CategorySelectionForm";
            StartPosition = FormStartPosition.CenterParent;
            Text = "GridForm";
            ((System.ComponentModel.ISupportInitialize)GridControl1).EndInit();
            ((System.ComponentModel.ISupportInitialize)GridView1).EndInit();
            ((System.ComponentModel.ISupportInitialize)RepositoryItemCheckEdit1).EndInit();
            ResumeLayout(false);
        }

        /// <summary>
        /// Row model bound to the grid; the grid's FieldName values map to these property names, so
        /// renaming a property breaks its column.
        /// </summary>
        public class CategoryElement
        {
            /// <summary>
            /// The grid does not call this constructor; the form's own constructor uses it and then
            /// sets Category, CategoryType and IsTarget.
            /// </summary>
            public CategoryElement()
            {
            }

            /// <summary>
            /// Leaves IsTarget false and CategoryType at its default; only Category is filled.
            /// </summary>
            public CategoryElement(Category category)
            {
                Category = category;
            }

            /// <summary>
            /// Bound to the first column; true means target, or mask when the form was opened in
            /// mask mode.
            /// </summary>
            public bool IsTarget { get; set; }
            public Category Category { get; set; }
            /// <summary>
            /// Throws if Category is null, for example after the parameterless constructor when
            /// Category is never set.
            /// </summary>
            public string CategoryName => Category.Name;
            /// <summary>
            /// Bound to the grouping column, so rows with equal values fall under the same group
            /// header.
            /// </summary>
            public CategoryType CategoryType { get; set; }
        }

        /// <summary>
        /// Designer-created controls, built and configured in InitializeComponent. They are
        /// internal, so code in the same assembly can reach the grid and buttons.
        /// </summary>
        internal DevExpress.XtraGrid.GridControl GridControl1;
        internal GridView GridView1;
        internal Button btnCancel;
        internal Button btnOk;
        internal GridColumn GridColumnIsTarget;
        internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit RepositoryItemCheckEdit1;
        internal GridColumn GridColumnCategoryName;
        internal GridColumn CategoryTypeColumn;
    }
}
