using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace Valrefen.Revit
{
    [global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class BooleanModeSettingsForm : Valrefen.UI.ValrefenForm
    {


        // Form overrides dispose to clean up the component list.
        [global::System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components is not null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        // Required by the Windows Form Designer
        private global::System.ComponentModel.IContainer components;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [global::System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            grdCategories = new DevExpress.XtraGrid.GridControl();
            GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            GridView1.RowStyle += new DevExpress.XtraGrid.Views.Grid.RowStyleEventHandler(View1_RowStyle);
            GridView1.SelectionChanged += new DevExpress.Data.SelectionChangedEventHandler(View1_SelectionChanged);
            GridView1.MouseDown += new global::System.Windows.Forms.MouseEventHandler(View1_MouseDown);
            colCategoryName = new DevExpress.XtraGrid.Columns.GridColumn();
            colCategoryMode = new DevExpress.XtraGrid.Columns.GridColumn();
            RepositoryItemImageComboBox1 = new DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox();
            RepositoryItemImageComboBox1.EditValueChanged += new global::System.EventHandler(PostEditor_EditValueChanged);
            ValrefenHelpButton1 = new Valrefen.UI.ValrefenHelpButton();
            btnCancel = new global::System.Windows.Forms.Button();
            btnOk = new global::System.Windows.Forms.Button();
            btnOk.Click += new global::System.EventHandler(btnOk_Click);
            SplitContainer1 = new global::System.Windows.Forms.SplitContainer();
            prpSettings = new DevExpress.XtraVerticalGrid.PropertyGridControl();
            BuiltInCategoryButtonEdit = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            PropertyDescriptionControl1 = new DevExpress.XtraVerticalGrid.PropertyDescriptionControl();
            ((global::System.ComponentModel.ISupportInitialize)grdCategories).BeginInit();
            ((global::System.ComponentModel.ISupportInitialize)GridView1).BeginInit();
            ((global::System.ComponentModel.ISupportInitialize)RepositoryItemImageComboBox1).BeginInit();
            ((global::System.ComponentModel.ISupportInitialize)SplitContainer1).BeginInit();
            SplitContainer1.Panel1.SuspendLayout();
            SplitContainer1.Panel2.SuspendLayout();
            SplitContainer1.SuspendLayout();
            ((global::System.ComponentModel.ISupportInitialize)prpSettings).BeginInit();
            ((global::System.ComponentModel.ISupportInitialize)BuiltInCategoryButtonEdit).BeginInit();
            SuspendLayout();
            // 
            // grdCategories
            // 
            grdCategories.Anchor = (global::System.Windows.Forms.AnchorStyles)(global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left | global::System.Windows.Forms.AnchorStyles.Right);
            grdCategories.Location = new global::System.Drawing.Point(0, 166);
            grdCategories.LookAndFeel.SkinName = "Office 2010 Silver";
            grdCategories.LookAndFeel.UseDefaultLookAndFeel = false;
            grdCategories.MainView = GridView1;
            grdCategories.Margin = new global::System.Windows.Forms.Padding(3, 3, 3, 12);
            grdCategories.Name = "grdCategories";
            grdCategories.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] { RepositoryItemImageComboBox1 });
            grdCategories.Size = new global::System.Drawing.Size(384, 346);
            grdCategories.TabIndex = 0;
            grdCategories.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { GridView1 });
            // 
            // GridView1
            // 
            GridView1.Appearance.ColumnFilterButton.BackColor = global::System.Drawing.Color.DarkGray;
            GridView1.Appearance.ColumnFilterButton.BorderColor = global::System.Drawing.Color.DarkGray;
            GridView1.Appearance.ColumnFilterButton.ForeColor = global::System.Drawing.Color.DimGray;
            GridView1.Appearance.ColumnFilterButton.Options.UseBackColor = true;
            GridView1.Appearance.ColumnFilterButton.Options.UseBorderColor = true;
            GridView1.Appearance.ColumnFilterButton.Options.UseForeColor = true;
            GridView1.Appearance.ColumnFilterButtonActive.BackColor = global::System.Drawing.Color.DarkGray;
            GridView1.Appearance.ColumnFilterButtonActive.BorderColor = global::System.Drawing.Color.DarkGray;
            GridView1.Appearance.ColumnFilterButtonActive.ForeColor = global::System.Drawing.Color.Gainsboro;
            GridView1.Appearance.ColumnFilterButtonActive.Options.UseBackColor = true;
            GridView1.Appearance.ColumnFilterButtonActive.Options.UseBorderColor = true;
            GridView1.Appearance.ColumnFilterButtonActive.Options.UseForeColor = true;
            GridView1.Appearance.Empty.BackColor = global::System.Drawing.Color.DimGray;
            GridView1.Appearance.Empty.GradientMode = global::System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal;
            GridView1.Appearance.Empty.Options.UseBackColor = true;
            GridView1.Appearance.EvenRow.BackColor = global::System.Drawing.Color.WhiteSmoke;
            GridView1.Appearance.EvenRow.Options.UseBackColor = true;
            GridView1.Appearance.FilterCloseButton.BackColor = global::System.Drawing.Color.Gray;
            GridView1.Appearance.FilterCloseButton.BorderColor = global::System.Drawing.Color.Gray;
            GridView1.Appearance.FilterCloseButton.Options.UseBackColor = true;
            GridView1.Appearance.FilterCloseButton.Options.UseBorderColor = true;
            GridView1.Appearance.FilterPanel.BackColor = global::System.Drawing.Color.Gray;
            GridView1.Appearance.FilterPanel.ForeColor = global::System.Drawing.Color.Black;
            GridView1.Appearance.FilterPanel.Options.UseBackColor = true;
            GridView1.Appearance.FilterPanel.Options.UseForeColor = true;
            GridView1.Appearance.FocusedRow.BackColor = global::System.Drawing.Color.Black;
            GridView1.Appearance.FocusedRow.ForeColor = global::System.Drawing.Color.White;
            GridView1.Appearance.FocusedRow.Options.UseBackColor = true;
            GridView1.Appearance.FocusedRow.Options.UseForeColor = true;
            GridView1.Appearance.FooterPanel.BackColor = global::System.Drawing.Color.DarkGray;
            GridView1.Appearance.FooterPanel.BorderColor = global::System.Drawing.Color.DarkGray;
            GridView1.Appearance.FooterPanel.Options.UseBackColor = true;
            GridView1.Appearance.FooterPanel.Options.UseBorderColor = true;
            GridView1.Appearance.GroupButton.BackColor = global::System.Drawing.Color.Silver;
            GridView1.Appearance.GroupButton.BorderColor = global::System.Drawing.Color.Silver;
            GridView1.Appearance.GroupButton.Options.UseBackColor = true;
            GridView1.Appearance.GroupButton.Options.UseBorderColor = true;
            GridView1.Appearance.GroupFooter.BackColor = global::System.Drawing.Color.Silver;
            GridView1.Appearance.GroupFooter.BorderColor = global::System.Drawing.Color.Silver;
            GridView1.Appearance.GroupFooter.Options.UseBackColor = true;
            GridView1.Appearance.GroupFooter.Options.UseBorderColor = true;
            GridView1.Appearance.GroupPanel.BackColor = global::System.Drawing.Color.DimGray;
            GridView1.Appearance.GroupPanel.ForeColor = global::System.Drawing.Color.White;
            GridView1.Appearance.GroupPanel.Options.UseBackColor = true;
            GridView1.Appearance.GroupPanel.Options.UseForeColor = true;
            GridView1.Appearance.GroupRow.BackColor = global::System.Drawing.Color.Silver;
            GridView1.Appearance.GroupRow.Font = new global::System.Drawing.Font("Tahoma", 8.0f, global::System.Drawing.FontStyle.Bold);
            GridView1.Appearance.GroupRow.Options.UseBackColor = true;
            GridView1.Appearance.GroupRow.Options.UseFont = true;
            GridView1.Appearance.HeaderPanel.BackColor = global::System.Drawing.Color.DarkGray;
            GridView1.Appearance.HeaderPanel.BorderColor = global::System.Drawing.Color.DarkGray;
            GridView1.Appearance.HeaderPanel.Options.UseBackColor = true;
            GridView1.Appearance.HeaderPanel.Options.UseBorderColor = true;
            GridView1.Appearance.HideSelectionRow.BackColor = global::System.Drawing.Color.LightSlateGray;
            GridView1.Appearance.HideSelectionRow.Options.UseBackColor = true;
            GridView1.Appearance.HorzLine.BackColor = global::System.Drawing.Color.LightGray;
            GridView1.Appearance.HorzLine.Options.UseBackColor = true;
            GridView1.Appearance.OddRow.BackColor = global::System.Drawing.Color.White;
            GridView1.Appearance.OddRow.Options.UseBackColor = true;
            GridView1.Appearance.Preview.BackColor = global::System.Drawing.Color.Gainsboro;
            GridView1.Appearance.Preview.ForeColor = global::System.Drawing.Color.DimGray;
            GridView1.Appearance.Preview.Options.UseBackColor = true;
            GridView1.Appearance.Preview.Options.UseForeColor = true;
            GridView1.Appearance.Row.BackColor = global::System.Drawing.Color.White;
            GridView1.Appearance.Row.Options.UseBackColor = true;
            GridView1.Appearance.RowSeparator.BackColor = global::System.Drawing.Color.DimGray;
            GridView1.Appearance.RowSeparator.Options.UseBackColor = true;
            GridView1.Appearance.SelectedRow.BackColor = global::System.Drawing.Color.DimGray;
            GridView1.Appearance.SelectedRow.Options.UseBackColor = true;
            GridView1.Appearance.VertLine.BackColor = global::System.Drawing.Color.LightGray;
            GridView1.Appearance.VertLine.Options.UseBackColor = true;
            GridView1.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] { colCategoryName, colCategoryMode });
            GridView1.GridControl = grdCategories;
            GridView1.GroupSummary.AddRange(new DevExpress.XtraGrid.GridSummaryItem[] { new DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Count, "", null, "({0})") });
            GridView1.IndicatorWidth = 35;
            GridView1.Name = "GridView1";
            GridView1.OptionsView.EnableAppearanceEvenRow = true;
            GridView1.OptionsView.EnableAppearanceOddRow = true;
            GridView1.OptionsView.ShowAutoFilterRow = true;
            GridView1.OptionsView.ShowGroupedColumns = true;
            GridView1.OptionsView.ShowGroupPanel = false;
            // 
            // colCategoryName
            // 
            colCategoryName.Caption = "Category Name";
            colCategoryName.FieldName = "Name";
            colCategoryName.Name = "colCategoryName";
            colCategoryName.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
            colCategoryName.Visible = true;
            colCategoryName.VisibleIndex = 0;
            // 
            // colCategoryMode
            // 
            colCategoryMode.Caption = "Category Mode";
            colCategoryMode.ColumnEdit = RepositoryItemImageComboBox1;
            colCategoryMode.FieldName = "Mode";
            colCategoryMode.Name = "colCategoryMode";
            colCategoryMode.Visible = true;
            colCategoryMode.VisibleIndex = 1;
            // 
            // RepositoryItemImageComboBox1
            // 
            RepositoryItemImageComboBox1.AutoHeight = false;
            RepositoryItemImageComboBox1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
            RepositoryItemImageComboBox1.Name = "RepositoryItemImageComboBox1";
            // 
            // ValrefenHelpButton1
            // 
            ValrefenHelpButton1.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
            ValrefenHelpButton1.AutoSize = true;
            ValrefenHelpButton1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            ValrefenHelpButton1.BackColor = global::System.Drawing.Color.Transparent;
            ValrefenHelpButton1.Location = new global::System.Drawing.Point(349, 527);
            ValrefenHelpButton1.Name = "ValrefenHelpButton1";
            ValrefenHelpButton1.ShowParentFormHelp = true;
            ValrefenHelpButton1.Size = new global::System.Drawing.Size(23, 23);
            ValrefenHelpButton1.TabIndex = 8;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
            btnCancel.DialogResult = global::System.Windows.Forms.DialogResult.Cancel;
            btnCancel.Location = new global::System.Drawing.Point(268, 527);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new global::System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 7;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOk
            // 
            btnOk.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
            btnOk.DialogResult = global::System.Windows.Forms.DialogResult.OK;
            btnOk.Location = new global::System.Drawing.Point(187, 527);
            btnOk.Name = "btnOk";
            btnOk.Size = new global::System.Drawing.Size(75, 23);
            btnOk.TabIndex = 6;
            btnOk.Text = "OK";
            btnOk.UseVisualStyleBackColor = true;
            // 
            // SplitContainer1
            // 
            SplitContainer1.Dock = global::System.Windows.Forms.DockStyle.Top;
            SplitContainer1.Location = new global::System.Drawing.Point(0, 0);
            SplitContainer1.Name = "SplitContainer1";
            SplitContainer1.Orientation = global::System.Windows.Forms.Orientation.Horizontal;
            // 
            // SplitContainer1.Panel1
            // 
            SplitContainer1.Panel1.Controls.Add(prpSettings);
            // 
            // SplitContainer1.Panel2
            // 
            SplitContainer1.Panel2.Controls.Add(PropertyDescriptionControl1);
            SplitContainer1.Size = new global::System.Drawing.Size(384, 170);
            SplitContainer1.SplitterDistance = 100;
            SplitContainer1.TabIndex = 9;
            // 
            // prpSettings
            // 
            prpSettings.Dock = global::System.Windows.Forms.DockStyle.Fill;
            prpSettings.Location = new global::System.Drawing.Point(0, 0);
            prpSettings.LookAndFeel.SkinName = "Office 2010 Silver";
            prpSettings.LookAndFeel.UseDefaultLookAndFeel = false;
            prpSettings.Name = "prpSettings";
            prpSettings.OptionsBehavior.PropertySort = DevExpress.XtraVerticalGrid.PropertySort.NoSort;
            prpSettings.OptionsView.ShowRootCategories = false;
            prpSettings.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] { BuiltInCategoryButtonEdit });
            prpSettings.Size = new global::System.Drawing.Size(384, 100);
            prpSettings.TabIndex = 0;
            // 
            // BuiltInCategoryButtonEdit
            // 
            BuiltInCategoryButtonEdit.AutoHeight = false;
            BuiltInCategoryButtonEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton() });
            BuiltInCategoryButtonEdit.Name = "BuiltInCategoryButtonEdit";
            BuiltInCategoryButtonEdit.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            // 
            // PropertyDescriptionControl1
            // 
            PropertyDescriptionControl1.Dock = global::System.Windows.Forms.DockStyle.Fill;
            PropertyDescriptionControl1.Location = new global::System.Drawing.Point(0, 0);
            PropertyDescriptionControl1.Name = "PropertyDescriptionControl1";
            PropertyDescriptionControl1.PropertyGrid = prpSettings;
            PropertyDescriptionControl1.Size = new global::System.Drawing.Size(384, 66);
            PropertyDescriptionControl1.TabIndex = 0;
            PropertyDescriptionControl1.TabStop = false;
            // 
            // BooleanModeSettingsForm
            // 
            AutoScaleDimensions = new global::System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new global::System.Drawing.Size(384, 562);
            Controls.Add(SplitContainer1);
            Controls.Add(ValrefenHelpButton1);
            Controls.Add(btnCancel);
            Controls.Add(btnOk);
            Controls.Add(grdCategories);
            Name = "BooleanModeSettingsForm";
            Text = "Advanced Geometry Settings";
            ((global::System.ComponentModel.ISupportInitialize)grdCategories).EndInit();
            ((global::System.ComponentModel.ISupportInitialize)GridView1).EndInit();
            ((global::System.ComponentModel.ISupportInitialize)RepositoryItemImageComboBox1).EndInit();
            SplitContainer1.Panel1.ResumeLayout(false);
            SplitContainer1.Panel2.ResumeLayout(false);
            ((global::System.ComponentModel.ISupportInitialize)SplitContainer1).EndInit();
            SplitContainer1.ResumeLayout(false);
            ((global::System.ComponentModel.ISupportInitialize)prpSettings).EndInit();
            ((global::System.ComponentModel.ISupportInitialize)BuiltInCategoryButtonEdit).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        internal DevExpress.XtraGrid.GridControl grdCategories;
        internal DevExpress.XtraGrid.Views.Grid.GridView GridView1;
        internal DevExpress.XtraGrid.Columns.GridColumn colCategoryName;
        internal DevExpress.XtraGrid.Columns.GridColumn colCategoryMode;
        internal UI.ValrefenHelpButton ValrefenHelpButton1;
        internal global::System.Windows.Forms.Button btnCancel;
        internal global::System.Windows.Forms.Button btnOk;
        internal DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox RepositoryItemImageComboBox1;
        internal global::System.Windows.Forms.SplitContainer SplitContainer1;
        internal DevExpress.XtraVerticalGrid.PropertyGridControl prpSettings;
        internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit BuiltInCategoryButtonEdit;
        internal DevExpress.XtraVerticalGrid.PropertyDescriptionControl PropertyDescriptionControl1;
    }
}
