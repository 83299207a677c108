/*
 * A dialog that lists calculations in a DevExpress grid, with bound columns for name, mode, size
 * and calculation time plus an Actions column offering View and Delete buttons. OK and Cancel
 * close it with the matching DialogResult, including through the Enter and Escape keys. The two
 * Localize helpers overwrite the designer's default captions with resource strings keyed by
 * control, grid and column names. Each control is reachable through an internal virtual property
 * whose accessors are synchronized.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Valrefen.Core;
using Valrefen.HeliosViewer;
using Valrefen.UI;
using Valrefen.WeatherData;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Valrefen.Revit;

[global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
[DesignerGenerated]
public class ValrefenRevitForm : ValrefenForm
{
	/// <summary>
	/// Released in Dispose only when this is non-null and disposing is true.
	/// </summary>
	private IContainer components;

	private ValrefenHelpButton _ValrefenHelpButton1;

	private Button _btnCancel;

	private Button _btnOk;

	private DevExpress.XtraGrid.GridControl _grdCalculations;

	private DevExpress.XtraGrid.Columns.GridColumn _NameColumn;

	private DevExpress.XtraGrid.Columns.GridColumn _ModeColumn;

	private DevExpress.XtraGrid.Columns.GridColumn _SizeColumn;

	private DevExpress.XtraGrid.Columns.GridColumn _ActionsColumn;

	/// <summary>
	/// Editor for the Actions column: two glyph buttons captioned View and Delete, with the text
	/// box hidden, so a cell shows only the buttons.
	/// </summary>
	private DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit _RepositoryItemButtonEdit1;

	private DevExpress.XtraGrid.Views.Grid.GridView _GridView1;

	/// <summary>
	/// Bound to CalculatedLocal and shown with the "g" format, the short date and short time of the
	/// current culture.
	/// </summary>
	private DevExpress.XtraGrid.Columns.GridColumn _DateTimeColumn;

	/// <summary>
	/// Runs only the base's parameterless constructor; the control fields stay null until
	/// InitializeComponent assigns them.
	/// </summary>
	public ValrefenRevitForm()
	{
	}

	/// <summary>
	/// Passes the settings-provider info and help-topic provider straight to the base form.
	/// </summary>
	public ValrefenRevitForm(ValrefenSettingsProviderInfo info, ValrefenHelpTopicProvider help)
		: base(info, help)
	{
	}

	/// <summary>
	/// Sets the form caption and each control's text from resources keyed by their Name. Only
	/// direct children of Controls are visited, so controls nested inside containers keep their
	/// text.
	/// </summary>
	protected void LocalizeControls()
	{
		// The key is the form's Name, which InitializeComponent sets to "ValrefenRevitForm".
		Text = ApplicationData.GetResource(Name);
		foreach (Control control in base.Controls)
		{
			// The grid is a direct child too, so its Text is replaced under the key
			// "_grdCalculations"; the OK button uses "_btnOk".
			control.Text = ApplicationData.GetResource(control.Name);
		}
	}

	/// <summary>
	/// Resource keys are the grid name, an underscore, then the band or column name with every
	/// "Band" or "Column" removed, not just a suffix. For example, grid "_grdCalculations" and
	/// column "_NameColumn" give the key "_grdCalculations__Name".
	/// </summary>
	protected void LocalizeGrid(DevExpress.XtraGrid.Views.Grid.GridView view, DevExpress.XtraGrid.GridControl grid)
	{
		// For a view that is not a BandedGridView the cast yields null and the empty sequence
		// skips this loop; GridView1 is a plain GridView, so only its columns get captions.
		foreach (DevExpress.XtraGrid.Views.BandedGrid.GridBand band in (view as DevExpress.XtraGrid.Views.BandedGrid.BandedGridView)?.Bands ?? Enumerable.Empty<DevExpress.XtraGrid.Views.BandedGrid.GridBand>())
		{
			band.Caption = ApplicationData.GetResource(grid.Name + "_" + band.Name.Replace("Band", ""));
		}
		foreach (DevExpress.XtraGrid.Columns.GridColumn column in view.Columns)
		{
			// For example, "_DateTimeColumn" becomes "_DateTime", giving the key
			// "_grdCalculations__DateTime".
			column.Caption = ApplicationData.GetResource(grid.Name + "_" + column.Name.Replace("Column", ""));
		}
	}

	[DebuggerNonUserCode]
	protected override void Dispose(bool disposing)
	{
		// The finally block makes the base form dispose even when disposing the components
		// container throws.
		try
		{
			// When disposing is false, only the base call below runs and the container is left
			// alone.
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
	/// The BeginInit/EndInit pairs and SuspendLayout/ResumeLayout bracket all property setting, so
	/// the grid, view and button editor apply it only after every value is in place. The form and
	/// button texts set here are defaults that LocalizeControls can replace.
	/// </summary>
	[DebuggerStepThrough]
	private void InitializeComponent()
	{
		this._ValrefenHelpButton1 = new Valrefen.UI.ValrefenHelpButton();
		this._btnCancel = new System.Windows.Forms.Button();
		this._btnOk = new System.Windows.Forms.Button();
		this._grdCalculations = new DevExpress.XtraGrid.GridControl();
		this._GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
		this._NameColumn = new DevExpress.XtraGrid.Columns.GridColumn();
		this._ModeColumn = new DevExpress.XtraGrid.Columns.GridColumn();
		this._SizeColumn = new DevExpress.XtraGrid.Columns.GridColumn();
		this._DateTimeColumn = new DevExpress.XtraGrid.Columns.GridColumn();
		this._ActionsColumn = new DevExpress.XtraGrid.Columns.GridColumn();
		this._RepositoryItemButtonEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
		((System.ComponentModel.ISupportInitialize)this._grdCalculations).BeginInit();
		((System.ComponentModel.ISupportInitialize)this._GridView1).BeginInit();
		((System.ComponentModel.ISupportInitialize)this._RepositoryItemButtonEdit1).BeginInit();
		base.SuspendLayout();
		this._ValrefenHelpButton1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
		this._ValrefenHelpButton1.AutoSize = true;
		this._ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
		this._ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent;
		this._ValrefenHelpButton1.Location = new System.Drawing.Point(549, 527);
		this._ValrefenHelpButton1.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
		this._ValrefenHelpButton1.Name = "_ValrefenHelpButton1";
		this._ValrefenHelpButton1.ShowParentFormHelp = true;
		this._ValrefenHelpButton1.Size = new System.Drawing.Size(23, 23);
		this._ValrefenHelpButton1.TabIndex = 27;
		this._btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
		this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		this._btnCancel.Location = new System.Drawing.Point(465, 527);
		this._btnCancel.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
		this._btnCancel.Name = "_btnCancel";
		this._btnCancel.Size = new System.Drawing.Size(75, 23);
		this._btnCancel.TabIndex = 26;
		this._btnCancel.Text = "Cancel";
		this._btnCancel.UseVisualStyleBackColor = true;
		this._btnOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
		this._btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
		this._btnOk.Location = new System.Drawing.Point(384, 527);
		this._btnOk.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
		this._btnOk.Name = "_btnOk";
		this._btnOk.Size = new System.Drawing.Size(75, 23);
		this._btnOk.TabIndex = 25;
		this._btnOk.Text = "Ok";
		this._btnOk.UseVisualStyleBackColor = true;
		this._grdCalculations.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this._grdCalculations.Location = new System.Drawing.Point(12, 12);
		this._grdCalculations.LookAndFeel.SkinName = "Office 2010 Silver";
		this._grdCalculations.LookAndFeel.UseDefaultLookAndFeel = false;
		this._grdCalculations.MainView = this._GridView1;
		this._grdCalculations.Name = "_grdCalculations";
		this._grdCalculations.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[1] { this._RepositoryItemButtonEdit1 });
		this._grdCalculations.Size = new System.Drawing.Size(560, 506);
		this._grdCalculations.TabIndex = 28;
		this._grdCalculations.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[1] { this._GridView1 });
		this._GridView1.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[5] { this._NameColumn, this._ModeColumn, this._SizeColumn, this._DateTimeColumn, this._ActionsColumn });
		this._GridView1.GridControl = this._grdCalculations;
		this._GridView1.Name = "_GridView1";
		this._GridView1.OptionsSelection.EnableAppearanceFocusedCell = false;
		this._GridView1.OptionsView.ShowAutoFilterRow = true;
		this._GridView1.OptionsView.ShowGroupPanel = false;
		this._NameColumn.Caption = "Calculation Name";
		this._NameColumn.FieldName = "NameDescription";
		this._NameColumn.Name = "_NameColumn";
		this._NameColumn.OptionsColumn.AllowEdit = false;
		this._NameColumn.OptionsColumn.ReadOnly = true;
		this._NameColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
		this._NameColumn.Visible = true;
		this._NameColumn.VisibleIndex = 0;
		this._NameColumn.Width = 175;
		this._ModeColumn.AppearanceCell.Options.UseTextOptions = true;
		this._ModeColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near;
		this._ModeColumn.Caption = "Mode";
		this._ModeColumn.FieldName = "CalculationSettings.CalcPointsLayerId";
		this._ModeColumn.Name = "_ModeColumn";
		this._ModeColumn.OptionsColumn.AllowEdit = false;
		this._ModeColumn.OptionsColumn.FixedWidth = true;
		this._ModeColumn.OptionsColumn.ReadOnly = true;
		this._ModeColumn.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains;
		this._ModeColumn.Visible = true;
		this._ModeColumn.VisibleIndex = 1;
		this._ModeColumn.Width = 80;
		this._SizeColumn.AppearanceCell.Options.UseTextOptions = true;
		this._SizeColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
		this._SizeColumn.Caption = "Size";
		this._SizeColumn.FieldName = "RadiositySolutionFileInfo.Size";
		this._SizeColumn.Name = "_SizeColumn";
		this._SizeColumn.OptionsColumn.AllowEdit = false;
		this._SizeColumn.OptionsColumn.FixedWidth = true;
		this._SizeColumn.OptionsColumn.ReadOnly = true;
		this._SizeColumn.Visible = true;
		this._SizeColumn.VisibleIndex = 2;
		this._SizeColumn.Width = 50;
		this._DateTimeColumn.Caption = "Calculated";
		this._DateTimeColumn.DisplayFormat.FormatString = "g";
		this._DateTimeColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime;
		this._DateTimeColumn.FieldName = "CalculatedLocal";
		this._DateTimeColumn.Name = "_DateTimeColumn";
		this._DateTimeColumn.OptionsColumn.AllowEdit = false;
		this._DateTimeColumn.OptionsColumn.ReadOnly = true;
		this._DateTimeColumn.Visible = true;
		this._DateTimeColumn.VisibleIndex = 3;
		this._DateTimeColumn.Width = 150;
		this._ActionsColumn.Caption = "Actions";
		this._ActionsColumn.ColumnEdit = this._RepositoryItemButtonEdit1;
		this._ActionsColumn.Name = "_ActionsColumn";
		this._ActionsColumn.OptionsColumn.FixedWidth = true;
		this._ActionsColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways;
		this._ActionsColumn.Visible = true;
		this._ActionsColumn.VisibleIndex = 4;
		this._ActionsColumn.Width = 100;
		this._RepositoryItemButtonEdit1.AutoHeight = false;
		DevExpress.XtraEditors.Controls.EditorButtonImageOptions imageOptions = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
		DevExpress.Utils.SerializableAppearanceObject appearanceObject = new DevExpress.Utils.SerializableAppearanceObject();
		appearanceObject.ForeColor = System.Drawing.Color.Black;
		appearanceObject.Options.UseForeColor = true;
		DevExpress.Utils.SerializableAppearanceObject appearanceObject2 = new DevExpress.Utils.SerializableAppearanceObject();
		appearanceObject2.ForeColor = System.Drawing.Color.Black;
		appearanceObject2.Options.UseForeColor = true;
		DevExpress.Utils.SerializableAppearanceObject appearanceObject3 = new DevExpress.Utils.SerializableAppearanceObject();
		appearanceObject3.ForeColor = System.Drawing.Color.Black;
		appearanceObject3.Options.UseForeColor = true;
		DevExpress.Utils.SerializableAppearanceObject appearanceObject4 = new DevExpress.Utils.SerializableAppearanceObject();
		appearanceObject4.ForeColor = System.Drawing.Color.Black;
		appearanceObject4.Options.UseForeColor = true;
		DevExpress.XtraEditors.Controls.EditorButtonImageOptions imageOptions2 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
		DevExpress.Utils.SerializableAppearanceObject appearanceObject5 = new DevExpress.Utils.SerializableAppearanceObject();
		appearanceObject5.ForeColor = System.Drawing.Color.Black;
		appearanceObject5.Options.UseForeColor = true;
		DevExpress.Utils.SerializableAppearanceObject appearanceObject6 = new DevExpress.Utils.SerializableAppearanceObject();
		appearanceObject6.ForeColor = System.Drawing.Color.Black;
		appearanceObject6.Options.UseForeColor = true;
		DevExpress.Utils.SerializableAppearanceObject appearanceObject7 = new DevExpress.Utils.SerializableAppearanceObject();
		appearanceObject7.ForeColor = System.Drawing.Color.Black;
		appearanceObject7.Options.UseForeColor = true;
		DevExpress.Utils.SerializableAppearanceObject appearanceObject8 = new DevExpress.Utils.SerializableAppearanceObject();
		appearanceObject8.ForeColor = System.Drawing.Color.Black;
		appearanceObject8.Options.UseForeColor = true;
		this._RepositoryItemButtonEdit1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[2]
		{
			new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "View", -1, true, true, false, imageOptions, new DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), appearanceObject, appearanceObject2, appearanceObject3, appearanceObject4, "", null, null, DevExpress.Utils.ToolTipAnchor.Default),
			new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "Delete", -1, true, true, false, imageOptions2, new DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), appearanceObject5, appearanceObject6, appearanceObject7, appearanceObject8, "", null, null, DevExpress.Utils.ToolTipAnchor.Default)
		});
		this._RepositoryItemButtonEdit1.Name = "_RepositoryItemButtonEdit1";
		this._RepositoryItemButtonEdit1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor;
		base.AcceptButton = this._btnOk;
		base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
		base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		base.CancelButton = this._btnCancel;
		base.ClientSize = new System.Drawing.Size(584, 562);
		base.Controls.Add(this._grdCalculations);
		base.Controls.Add(this._ValrefenHelpButton1);
		base.Controls.Add(this._btnCancel);
		base.Controls.Add(this._btnOk);
		base.Name = "ValrefenRevitForm";
		this.Text = "Rendering Manager";
		((System.ComponentModel.ISupportInitialize)this._grdCalculations).EndInit();
		((System.ComponentModel.ISupportInitialize)this._GridView1).EndInit();
		((System.ComponentModel.ISupportInitialize)this._RepositoryItemButtonEdit1).EndInit();
		base.ResumeLayout(false);
		base.PerformLayout();
	}

	/// <summary>
	/// Each accessor of these properties locks the form instance, so gets and sets on one form run
	/// one at a time.
	/// </summary>
	internal virtual ValrefenHelpButton ValrefenHelpButton1
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _ValrefenHelpButton1;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_ValrefenHelpButton1 = value;
		}
	}

	internal virtual Button btnCancel
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _btnCancel;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_btnCancel = value;
		}
	}

	internal virtual Button btnOk
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _btnOk;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_btnOk = value;
		}
	}

	/// <summary>
	/// The setter only swaps the field; it does not add the new grid to Controls or remove the old
	/// one.
	/// </summary>
	internal virtual DevExpress.XtraGrid.GridControl grdCalculations
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _grdCalculations;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_grdCalculations = value;
		}
	}

	internal virtual DevExpress.XtraGrid.Columns.GridColumn NameColumn
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _NameColumn;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_NameColumn = value;
		}
	}

	internal virtual DevExpress.XtraGrid.Columns.GridColumn ModeColumn
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _ModeColumn;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_ModeColumn = value;
		}
	}

	internal virtual DevExpress.XtraGrid.Columns.GridColumn SizeColumn
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _SizeColumn;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_SizeColumn = value;
		}
	}

	internal virtual DevExpress.XtraGrid.Columns.GridColumn ActionsColumn
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _ActionsColumn;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_ActionsColumn = value;
		}
	}

	internal virtual DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit RepositoryItemButtonEdit1
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _RepositoryItemButtonEdit1;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_RepositoryItemButtonEdit1 = value;
		}
	}

	/// <summary>
	/// Replacing the view here does not change the grid's MainView, which stays the view assigned
	/// in InitializeComponent.
	/// </summary>
	internal virtual DevExpress.XtraGrid.Views.Grid.GridView GridView1
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _GridView1;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_GridView1 = value;
		}
	}

	/// <summary>
	/// The getter returns the field as is, so it is null before InitializeComponent has run.
	/// </summary>
	internal virtual DevExpress.XtraGrid.Columns.GridColumn DateTimeColumn
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return _DateTimeColumn;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			_DateTimeColumn = value;
		}
	}
}
