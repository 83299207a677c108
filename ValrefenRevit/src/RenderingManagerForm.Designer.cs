using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using Valrefen.Core;
using Valrefen.Revit;
using Valrefen.UI;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Windows.Forms;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
public partial class RenderingManagerForm: ValrefenRevitForm
{
    private CalculationManager CalculationManager;
    private System.ComponentModel.IContainer components;
    public List<CalculationInfo> Calculations { get; set; }
    /// <summary>
    /// Chains to the full constructor with null settings-provider info.
    /// </summary>
    public RenderingManagerForm(CalculationManager calculationManager, List<CalculationInfo> calculations)
        : this(calculationManager, calculations, null) { }

    public List<CalculationInfo> CalculationsToDelete { get; set; } = new List<CalculationInfo>();
    /// <summary>
    /// InitializeComponent has to run first, because Initialize binds to the grid and columns it
    /// creates.
    /// </summary>
    public RenderingManagerForm(CalculationManager calculationManager, List<CalculationInfo> calculations, Valrefen.Core.ValrefenSettingsProviderInfo info)
            : base(info, ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Rendering_Manager))
    {
        InitializeComponent();
        CalculationManager = calculationManager;
        Calculations = calculations;
        Initialize();
    }
    void Initialize()
    {
        Icon = System.Drawing.Icon.FromHandle(ResourceReader.RenderingManagerCommand_Large.GetHicon());
        // Binds the caller's list itself, so deletions made in this dialog also change the list
        // the caller holds.
        grdCalculations.DataSource = Calculations;
        NameColumn.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending;
        // Sizes the columns after binding so the widths fit the loaded rows.
        GridView1.BestFitColumns();
    }

    public override void Localize()
    {
        base.Localize();
        LocalizeGrid(GridView1, grdCalculations);
    }
    /// <summary>
    /// Formats the raw cell values: Size is shown as a byte string, and Mode is parsed from its
    /// stored string, with text that fails to parse shown as None. Null values keep their default
    /// text.
    /// </summary>
    private void GridView1_CustomColumnDisplayText(object sender, CustomColumnDisplayTextEventArgs e)
    {
        if (e.Value != null) {
            if (e.Column == SizeColumn)
                e.DisplayText = NumericExtensions.ToByteString(Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(e.Value));
            else if (e.Column == ModeColumn)
                e.DisplayText = ((CalculationMode)((string)e.Value).ParseEnumOrDefault(CalculationMode.None)).ToResourceString();
        }
    }
    /// <summary>
    /// Applies the pressed button to every selected row, not just the row whose button was clicked.
    /// </summary>
    private void RepositoryItemButtonEdit1_ButtonPressed(object sender, ButtonPressedEventArgs e)
    {
        foreach (var i in GridView1.GetSelectedRows())
        {
            var calculation = (CalculationInfo)GridView1.GetRow(i);
            switch (e.Button.Index)
            {
                // Button index 0 is "View" and index 1 is "Delete", matching the order in which
                // they are added in InitializeComponent.
                case 0:
                    CalculationManager.ViewRendering(calculation.Id);
                    break;
                case 1:
                    // Removes the row from the bound list, deletes the stored rendering, and then
                    // refreshes the grid so the removed row disappears.
                    Calculations.Remove(calculation);
                    CalculationManager.DeleteRendering(calculation.Id);
                    grdCalculations.RefreshDataSource();
                    break;
            }
        }
    }

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    [DebuggerNonUserCode()]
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

    [DebuggerStepThrough()]
    private void InitializeComponent()
    {
            DevExpress.XtraEditors.Controls.EditorButtonImageOptions EditorButtonImageOptions1 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
            DevExpress.Utils.SerializableAppearanceObject SerializableAppearanceObject1 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject SerializableAppearanceObject2 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject SerializableAppearanceObject3 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject SerializableAppearanceObject4 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.XtraEditors.Controls.EditorButtonImageOptions EditorButtonImageOptions2 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
            DevExpress.Utils.SerializableAppearanceObject SerializableAppearanceObject5 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject SerializableAppearanceObject6 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject SerializableAppearanceObject7 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject SerializableAppearanceObject8 = new DevExpress.Utils.SerializableAppearanceObject();
            ValrefenHelpButton1 = new Valrefen.UI.ValrefenHelpButton();
            btnCancel = new System.Windows.Forms.Button();
            btnOk = new System.Windows.Forms.Button();
            grdCalculations = new DevExpress.XtraGrid.GridControl();
            GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            GridView1.CustomColumnDisplayText += new DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventHandler(GridView1_CustomColumnDisplayText);
            NameColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            ModeColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            SizeColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            DateTimeColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            ActionsColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            RepositoryItemButtonEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            ((System.ComponentModel.ISupportInitialize)grdCalculations).BeginInit();
            ((System.ComponentModel.ISupportInitialize)GridView1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)RepositoryItemButtonEdit1).BeginInit();
            SuspendLayout();
            // 
            // ValrefenHelpButton1
            // 
            ValrefenHelpButton1.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
            ValrefenHelpButton1.AutoSize = true;
            ValrefenHelpButton1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent;
            ValrefenHelpButton1.Location = new System.Drawing.Point(549, 527);
            ValrefenHelpButton1.Margin = new Padding(3, 6, 3, 3);
            ValrefenHelpButton1.Name = "ValrefenHelpButton1";
            ValrefenHelpButton1.ShowParentFormHelp = true;
            ValrefenHelpButton1.Size = new System.Drawing.Size(23, 23);
            ValrefenHelpButton1.TabIndex = 27;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Location = new System.Drawing.Point(465, 527);
            btnCancel.Margin = new Padding(3, 6, 3, 3);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 26;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOk
            // 
            btnOk.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
            btnOk.DialogResult = DialogResult.OK;
            btnOk.Location = new System.Drawing.Point(384, 527);
            btnOk.Margin = new Padding(3, 6, 3, 3);
            btnOk.Name = "btnOk";
            btnOk.Size = new System.Drawing.Size(75, 23);
            btnOk.TabIndex = 25;
            btnOk.Text = "Ok";
            btnOk.UseVisualStyleBackColor = true;
            // 
            // grdCalculations
            // 
            grdCalculations.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            grdCalculations.Location = new System.Drawing.Point(12, 12);
            grdCalculations.LookAndFeel.SkinName = "Office 2010 Silver";
            grdCalculations.LookAndFeel.UseDefaultLookAndFeel = false;
            grdCalculations.MainView = GridView1;
            grdCalculations.Name = "grdCalculations";
            grdCalculations.RepositoryItems.AddRange(new RepositoryItem[] { RepositoryItemButtonEdit1 });
            grdCalculations.Size = new System.Drawing.Size(560, 506);
            grdCalculations.TabIndex = 28;
            grdCalculations.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { GridView1 });
            // 
            // GridView1
            // 
            GridView1.Columns.AddRange(new GridColumn[] { NameColumn, ModeColumn, SizeColumn, DateTimeColumn, ActionsColumn });
            GridView1.GridControl = grdCalculations;
            GridView1.Name = "_GridView1";
            GridView1.OptionsSelection.EnableAppearanceFocusedCell = false;
            GridView1.OptionsView.ShowAutoFilterRow = true;
            GridView1.OptionsView.ShowGroupPanel = false;
            // 
            // NameColumn
            // 
            NameColumn.Caption = "Calculation Name";
            NameColumn.FieldName = "NameDescription";
            NameColumn.Name = "NameColumn";
            NameColumn.OptionsColumn.AllowEdit = false;
            NameColumn.OptionsColumn.ReadOnly = true;
            NameColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
            NameColumn.Visible = true;
            NameColumn.VisibleIndex = 0;
            NameColumn.Width = 175;

            ModeColumn.AppearanceCell.Options.UseTextOptions = true;
            ModeColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near;
            ModeColumn.Caption = "Mode";
            ModeColumn.FieldName = "CalculationSettings.CalcPointsLayerId";
            ModeColumn.Name = "ModeColumn";
            ModeColumn.OptionsColumn.AllowEdit = false;
            ModeColumn.OptionsColumn.FixedWidth = true;
            ModeColumn.OptionsColumn.ReadOnly = true;
            ModeColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
            ModeColumn.Visible = true;
            ModeColumn.VisibleIndex = 1;
            ModeColumn.Width = 80;

            SizeColumn.AppearanceCell.Options.UseTextOptions = true;
            SizeColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            SizeColumn.Caption = "Size";
            SizeColumn.FieldName = "RadiositySolutionFileInfo.Size";
            SizeColumn.Name = "SizeColumn";
            SizeColumn.OptionsColumn.AllowEdit = false;
            SizeColumn.OptionsColumn.FixedWidth = true;
            SizeColumn.OptionsColumn.ReadOnly = true;
            SizeColumn.Visible = true;
            SizeColumn.VisibleIndex = 2;
            SizeColumn.Width = 50;
            // 
            // DateTimeColumn
            // 
            DateTimeColumn.Caption = "Calculated";
            DateTimeColumn.DisplayFormat.FormatString = "g";
            DateTimeColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime;
            DateTimeColumn.FieldName = "CalculatedLocal";
            DateTimeColumn.Name = "DateTimeColumn";
            DateTimeColumn.OptionsColumn.AllowEdit = false;
            DateTimeColumn.OptionsColumn.ReadOnly = true;
            DateTimeColumn.Visible = true;
            DateTimeColumn.VisibleIndex = 3;
            DateTimeColumn.Width = 150;
            // 
            // ActionsColumn
            // 
            ActionsColumn.Caption = "Actions";
            ActionsColumn.ColumnEdit = RepositoryItemButtonEdit1;
            ActionsColumn.Name = "ActionsColumn";
            ActionsColumn.OptionsColumn.FixedWidth = true;
            ActionsColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways;
            ActionsColumn.Visible = true;
            ActionsColumn.VisibleIndex = 4;
            ActionsColumn.Width = 100;
            // 
            // RepositoryItemButtonEdit1
            // 
            RepositoryItemButtonEdit1.AutoHeight = false;
            SerializableAppearanceObject1.ForeColor = System.Drawing.Color.Black;
            SerializableAppearanceObject1.Options.UseForeColor = true;
            SerializableAppearanceObject2.ForeColor = System.Drawing.Color.Black;
            SerializableAppearanceObject2.Options.UseForeColor = true;
            SerializableAppearanceObject3.ForeColor = System.Drawing.Color.Black;
            SerializableAppearanceObject3.Options.UseForeColor = true;
            SerializableAppearanceObject4.ForeColor = System.Drawing.Color.Black;
            SerializableAppearanceObject4.Options.UseForeColor = true;
            SerializableAppearanceObject5.ForeColor = System.Drawing.Color.Black;
            SerializableAppearanceObject5.Options.UseForeColor = true;
            SerializableAppearanceObject6.ForeColor = System.Drawing.Color.Black;
            SerializableAppearanceObject6.Options.UseForeColor = true;
            SerializableAppearanceObject7.ForeColor = System.Drawing.Color.Black;
            SerializableAppearanceObject7.Options.UseForeColor = true;
            SerializableAppearanceObject8.ForeColor = System.Drawing.Color.Black;
            SerializableAppearanceObject8.Options.UseForeColor = true;
            RepositoryItemButtonEdit1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "View", -1, true, true, false, EditorButtonImageOptions1, new DevExpress.Utils.KeyShortcut(Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject4, "", null, null, DevExpress.Utils.ToolTipAnchor.Default), new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "Delete", -1, true, true, false, EditorButtonImageOptions2, new DevExpress.Utils.KeyShortcut(Keys.None), SerializableAppearanceObject5, SerializableAppearanceObject6, SerializableAppearanceObject7, SerializableAppearanceObject8, "", null, null, DevExpress.Utils.ToolTipAnchor.Default) });
            RepositoryItemButtonEdit1.Name = "_RepositoryItemButtonEdit1";
            RepositoryItemButtonEdit1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            // 
            // RenderingManagerForm
            // 
            AcceptButton = btnOk;
            AutoScaleDimensions = new SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = btnCancel;
            ClientSize = new Size(584, 562);
            Controls.Add(grdCalculations);
            Controls.Add(ValrefenHelpButton1);
            Controls.Add(btnCancel);
            Controls.Add(btnOk);
            Name = "RenderingManagerForm";
            Text = "Rendering Manager";
            ((System.ComponentModel.ISupportInitialize)grdCalculations).EndInit();
            ((System.ComponentModel.ISupportInitialize)GridView1).EndInit();
            ((System.ComponentModel.ISupportInitialize)RepositoryItemButtonEdit1).EndInit();
            ResumeLayout(false);
            PerformLayout();
    }

    [AccessedThroughProperty("GridView1")]
    private DevExpress.XtraGrid.Views.Grid.GridView _GridView1;

    /// <summary>
    /// The setter moves the display-text handler from the old view to the new one, so assigning the
    /// view attaches the handler exactly once.
    /// </summary>
    internal virtual DevExpress.XtraGrid.Views.Grid.GridView GridView1
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        get
        {
            return (this._GridView1);
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            if (this._GridView1 != null)
            {
                _GridView1.CustomColumnDisplayText -= GridView1_CustomColumnDisplayText;
            }
            this._GridView1 = value;
            if (this._GridView1 != null)
            {
                _GridView1.CustomColumnDisplayText += GridView1_CustomColumnDisplayText;
            }
        }
    }

    [AccessedThroughProperty("RepositoryItemButtonEdit1")]
    private DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit _RepositoryItemButtonEdit1;

    /// <summary>
    /// The setter moves the ButtonPressed handler the same way, so replacing the editor never
    /// leaves a handler attached to the old one.
    /// </summary>
    internal virtual DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit RepositoryItemButtonEdit1
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        get
        {
            return this._RepositoryItemButtonEdit1;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            if (this._RepositoryItemButtonEdit1 != null)
            {
                _RepositoryItemButtonEdit1.ButtonPressed -= RepositoryItemButtonEdit1_ButtonPressed;
            }
            this._RepositoryItemButtonEdit1 = value;
            if (this._RepositoryItemButtonEdit1 != null)
            {
                _RepositoryItemButtonEdit1.ButtonPressed += RepositoryItemButtonEdit1_ButtonPressed;
            }
        }
    }
}
