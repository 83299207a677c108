/*
 * A WinForms batch-calculation window that acts as the view for a BatchCalculationPresenter. It
 * shows calculation rows in a DevExpress grid, turns button clicks, cell clicks and grid edits
 * into IBatchCalculationView events, and lets the presenter push text, state and colour updates
 * back into single rows. Two HTTP listeners call in from other threads; their handlers set the
 * shared IsModelBlockedOrClosed flag and marshal work onto the UI thread through SafeInvoke, where
 * that flag gates the Export button. Row styling, the per-row editor, the hand-painted Rendering
 * cell and click handling all sort a row into the same three cases (running and so cancellable,
 * openable, or neither), so they stay consistent. The full constructor must build the presenter
 * before the form, grid and listeners are set up, and closing the form stops and saves every row's
 * task, stops the listeners and disposes the presenter.
 */
using DevExpress.Utils;
using DevExpress.XtraBars;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using Valrefen.Core.Serialization;
using Valrefen.HeliosViewer;
using Valrefen.Helios;
using Valrefen.UI;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace Valrefen.HeliosViewer;

[DesignerGenerated]
[SupportedOSPlatform("windows")]
public class HeliosCalculationManager : ValrefenForm, IBatchCalculationView
{
	/// <summary>
	/// Backing field for _presenter; the rest of the class reads and writes it through the
	/// synchronized property.
	/// </summary>
	private BatchCalculationPresenter __presenter;

	/// <summary>
	/// Backing field for _ModelChangeListener; assign through the property so the four event
	/// handlers move with the instance.
	/// </summary>
	private ModelChangeHttpListener __ModelChangeListener;

	private CalculationProgressHttpListener __CalculationProgressListener;

	private ModelChangeEventService _modelChangeEventService;

	private CalculationProgressEventService _calculationProgressEventService;

	/// <summary>
	/// Assigned at the very end of the full constructor, after the listeners are set up; the
	/// parameterless constructor leaves it unassigned.
	/// </summary>
	private readonly HeliosViewerSettings heliosViewerSettings;

	/// <summary>
	/// Written on listener threads by the model-change handlers and read on the UI thread. It is
	/// true after a blocked model change or a project close, and false after a model change or a
	/// project open. While it is true, ExportResultButtonEnabled can only yield false.
	/// </summary>
	private bool IsModelBlockedOrClosed;

	private IContainer components;

	internal GridControl GridControlBatch;

	internal GridView GridViewBatch;

	internal GridColumn ColName;

	internal GridColumn ColCalculationState;

	internal GridColumn ColCalculationProgress;

	internal GridColumn ColOpenCalculation;

	internal GridColumn ColComments;

	internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit RepositoryItemButtonEdit;

	internal Label LabelModelStatus;

	internal Button ButtonCalculateSelected;

	internal Button ButtonExport;

	internal CheckBox CheckBoxAutoExport;

	internal ProgressBar ProgressBarCalculation;

	internal Panel PanelBottom;

	internal GroupBox GroupBoxCalculation;

	internal GroupBox GroupBoxExport;

	internal DevExpress.XtraEditors.SpinEdit SpinEditMaxConcurrent;

	internal DevExpress.XtraEditors.LabelControl LabelMaxConcurrent;

	internal ToolTip ToolTipInstance;

	private BatchCalculationPresenter _presenter
	{
		// Synchronized on an instance accessor locks on this form instance, so presenter reads and
		// writes from listener threads are serialized with one another.
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return __presenter;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			__presenter = value;
		}
	}

	private ModelChangeHttpListener _ModelChangeListener
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return __ModelChangeListener;
		}
		// Moves all four subscriptions from the old listener to the new one. Assigning null, as
		// Dispose does, unhooks every handler, and assigning a new listener never leaves the old
		// one calling into this form.
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			if (__ModelChangeListener != null)
			{
				__ModelChangeListener.ModelChanged -= _ModelChangeListener_ModelChanged;
				__ModelChangeListener.ModelChangedBlocked -= _ModelChangeListener_ModelChangedBlocked;
				__ModelChangeListener.ProjectClosed -= _ModelChangeListener_ProjectClosed;
				__ModelChangeListener.ProjectOpened -= _ModelChangeListener_ProjectOpened;
			}
			__ModelChangeListener = value;
			if (__ModelChangeListener != null)
			{
				__ModelChangeListener.ModelChanged += _ModelChangeListener_ModelChanged;
				__ModelChangeListener.ModelChangedBlocked += _ModelChangeListener_ModelChangedBlocked;
				__ModelChangeListener.ProjectClosed += _ModelChangeListener_ProjectClosed;
				__ModelChangeListener.ProjectOpened += _ModelChangeListener_ProjectOpened;
			}
		}
	}

	private CalculationProgressHttpListener _CalculationProgressListener
	{
		[MethodImpl(MethodImplOptions.Synchronized)]
		get
		{
			return __CalculationProgressListener;
		}
		// Same handler swap as the model listener, for the single ProgressReceived event.
		[MethodImpl(MethodImplOptions.Synchronized)]
		set
		{
			if (__CalculationProgressListener != null)
			{
				__CalculationProgressListener.ProgressReceived -= _CalculationProgressListener_ProgressReceived;
			}
			__CalculationProgressListener = value;
			if (__CalculationProgressListener != null)
			{
				__CalculationProgressListener.ProgressReceived += _CalculationProgressListener_ProgressReceived;
			}
		}
	}

	/// <summary>
	/// Exposes the progress listener to other code; this class itself only stops it, on close and
	/// on dispose, and never calls StartListening on it.
	/// </summary>
	public CalculationProgressHttpListener CalculationProgressListener => _CalculationProgressListener;

	/// <summary>
	/// Each interface property from here on guards against a missing control: reads fall back to
	/// null or false, and writes are dropped.
	/// </summary>
	public object DataSource
	{
		get
		{
			if (GridControlBatch != null)
			{
				return GridControlBatch.DataSource;
			}
			return null;
		}
		set
		{
			if (GridControlBatch != null)
			{
				GridControlBatch.DataSource = value;
			}
		}
	}

	public bool CalculateButtonEnabled
	{
		get
		{
			if (ButtonCalculateSelected != null)
			{
				return ButtonCalculateSelected.Enabled;
			}
			return false;
		}
		set
		{
			if (ButtonCalculateSelected != null)
			{
				ButtonCalculateSelected.Enabled = value;
			}
		}
	}

	/// <summary>
	/// Both directions combine the button with IsModelBlockedOrClosed. Setting true while the model
	/// is blocked or closed still leaves the button disabled, and the getter reports false in that
	/// state even if the button itself is enabled.
	/// </summary>
	public bool ExportResultButtonEnabled
	{
		get
		{
			if (ButtonExport != null && ButtonExport.Enabled)
			{
				return !IsModelBlockedOrClosed;
			}
			return false;
		}
		set
		{
			if (ButtonExport != null)
			{
				ButtonExport.Enabled = value && !IsModelBlockedOrClosed;
			}
		}
	}

	public bool AutoExportEnabled
	{
		get
		{
			if (CheckBoxAutoExport != null)
			{
				return CheckBoxAutoExport.Checked;
			}
			return false;
		}
		set
		{
			if (CheckBoxAutoExport != null)
			{
				CheckBoxAutoExport.Checked = value;
			}
		}
	}

	public string FormTitle
	{
		get
		{
			return this.Text;
		}
		set
		{
			this.Text = value;
		}
	}

	public bool OpenCalculationButtonEnabled
	{
		get
		{
			return true;
		}
		set
		{
		}
	}

	/// <summary>
	/// Reads the spin editor's decimal EditValue as an int, so the designer default 4m reads as 4;
	/// without the editor it reports MinConcurrentCalculations.
	/// </summary>
	public int MaxConcurrentCalculations
	{
		get
		{
			if (SpinEditMaxConcurrent != null)
			{
				return Convert.ToInt32(SpinEditMaxConcurrent.EditValue);
			}
			return BatchCalculationConfiguration.MinConcurrentCalculations;
		}
		set
		{
			if (SpinEditMaxConcurrent != null)
			{
				// Clamps into the range MinConcurrentCalculations to
				// MaxAllowedConcurrentCalculations. A value above the maximum is stored as the
				// maximum, and one below the minimum is stored as the minimum.
				int num = Math.Max(BatchCalculationConfiguration.MinConcurrentCalculations, Math.Min(value, BatchCalculationConfiguration.MaxAllowedConcurrentCalculations));
				SpinEditMaxConcurrent.EditValue = num;
			}
		}
	}

	/// <summary>
	/// These events are the view's only outward channel. Each one is raised with the
	/// null-conditional operator, so an event with no subscribers is simply skipped.
	/// </summary>
	public event EventHandler CalculateClicked;

	public event EventHandler ExportResultClicked;

	public event EventHandler<bool> AutoExportChanged;

	public event EventHandler<CellContentClickEventArgs> CellContentClicked;

	public event EventHandler<CellValueChangedEventArgs> CellValueChanged;

	public event EventHandler<FormClosingRequestedEventArgs> FormClosingRequested;

	/// <summary>
	/// Here no presenter exists, so InitializeModelChangeListener creates only the event service
	/// and no HTTP listener, and no progress listener is created at all.
	/// </summary>
	public HeliosCalculationManager()
	{
		InitializeComponent();
		InitializeModelChangeListener();
		InitializeModelStatusLabel();
		if (CheckBoxAutoExport != null)
		{
			CheckBoxAutoExport.Checked = false;
		}
	}

	public HeliosCalculationManager(Dictionary<string, string> batchCalculationGroups, HeliosViewerSettings heliosViewerSettings, string heliosViewerSettingsPath)
	{
		InitializeComponent();
		if (CheckBoxAutoExport != null)
		{
			CheckBoxAutoExport.Checked = false;
		}
		// DesignMode is still false inside a constructor because the form has no site yet. The
		// LicenseManager check is therefore what keeps the designer from building a presenter,
		// loading rows and reading settings.
		if (!DesignMode && LicenseManager.UsageMode != LicenseUsageMode.Designtime)
		{
			// Order matters here too: ConfigureForm asks for the project name from the presenter
			// that InitializeMVP has just created.
			InitializeMVP(batchCalculationGroups, heliosViewerSettingsPath);
			ConfigureForm(heliosViewerSettings);
			SetupGridControl();
		}
		// This must follow InitializeMVP. The model listener asks _presenter for the project name,
		// and the progress service is built around _presenter; without a presenter (in the
		// designer) neither is made.
		InitializeModelChangeListener();
		InitializeCalculationProgressListener();
		InitializeModelStatusLabel();
		this.heliosViewerSettings = heliosViewerSettings;
	}

	/// <summary>
	/// Creates the HTTP listener only once and only when a presenter exists, because StartListening
	/// needs the project name. The event service is created whenever it is missing and is handed
	/// this form.
	/// </summary>
	private void InitializeModelChangeListener()
	{
		if (_ModelChangeListener == null && _presenter != null)
		{
			// Assigning through the property attaches the four handlers before StartListening
			// runs, so no notification can arrive before the handlers are in place.
			_ModelChangeListener = new ModelChangeHttpListener();
			_ModelChangeListener.StartListening(_presenter.GetProjectName());
		}
		if (_modelChangeEventService == null)
		{
			_modelChangeEventService = new ModelChangeEventService(this);
		}
	}

	/// <summary>
	/// The HTTP listener is created even without a presenter, but the service that handles its
	/// events needs one. While the service is missing,
	/// _CalculationProgressListener_ProgressReceived does nothing.
	/// </summary>
	private void InitializeCalculationProgressListener()
	{
		if (_CalculationProgressListener == null)
		{
			_CalculationProgressListener = new CalculationProgressHttpListener();
		}
		if (_calculationProgressEventService == null && _presenter != null)
		{
			_calculationProgressEventService = new CalculationProgressEventService(_presenter);
		}
	}

	/// <summary>
	/// The designer makes the status label visible with empty text; at startup it is cleared and
	/// hidden.
	/// </summary>
	private void InitializeModelStatusLabel()
	{
		if (LabelModelStatus != null)
		{
			LabelModelStatus.Text = string.Empty;
			LabelModelStatus.Visible = false;
		}
	}

	/// <summary>
	/// Each model-listener handler first sets IsModelBlockedOrClosed on the listener's thread, then
	/// marshals two steps to the UI thread: the service call, and re-applying the Export button
	/// state. Because the property setter ANDs the value with the flag, passing !flag yields true
	/// after a change or open and false after a block or close.
	/// </summary>
	private void _ModelChangeListener_ModelChanged(object sender, ModelChangeEventArgs e)
	{
		IsModelBlockedOrClosed = false;
		SafeInvoke(delegate
		{
			_modelChangeEventService.HandleModelChange(e, false);
		});
		SafeInvoke(delegate
		{
			((IBatchCalculationView)this).ExportResultButtonEnabled = !IsModelBlockedOrClosed;
		});
	}

	/// <summary>
	/// Same pattern as ModelChanged, except the model is treated as blocked and HandleModelChange
	/// receives true.
	/// </summary>
	private void _ModelChangeListener_ModelChangedBlocked(object sender, ModelChangeEventArgs e)
	{
		IsModelBlockedOrClosed = true;
		SafeInvoke(delegate
		{
			_modelChangeEventService.HandleModelChange(e, true);
		});
		SafeInvoke(delegate
		{
			((IBatchCalculationView)this).ExportResultButtonEnabled = !IsModelBlockedOrClosed;
		});
	}

	/// <summary>
	/// A project close disables export in the same way as a blocked change.
	/// </summary>
	private void _ModelChangeListener_ProjectClosed(object sender, ProjectClosedEventArgs e)
	{
		IsModelBlockedOrClosed = true;
		SafeInvoke(delegate
		{
			_modelChangeEventService.HandleProjectClosed(e);
		});
		SafeInvoke(delegate
		{
			((IBatchCalculationView)this).ExportResultButtonEnabled = !IsModelBlockedOrClosed;
		});
	}

	/// <summary>
	/// Reopening a project clears the flag, so the Export button is enabled again.
	/// </summary>
	private void _ModelChangeListener_ProjectOpened(object sender, ProjectOpenedEventArgs e)
	{
		IsModelBlockedOrClosed = false;
		SafeInvoke(delegate
		{
			_modelChangeEventService.HandleProjectOpened(e);
		});
		SafeInvoke(delegate
		{
			((IBatchCalculationView)this).ExportResultButtonEnabled = !IsModelBlockedOrClosed;
		});
	}

	/// <summary>
	/// Runs the service on the UI thread and passes the original sender through; the
	/// null-conditional call covers forms built without a presenter.
	/// </summary>
	private void _CalculationProgressListener_ProgressReceived(object sender, ICalculationProgress e)
	{
		SafeInvoke(delegate
		{
			_calculationProgressEventService?.HandleProgressReceived(sender, e);
		});
	}

	/// <summary>
	/// Off the UI thread it uses a synchronous Invoke, so the caller waits until the action has
	/// run. Exceptions from the action or from Invoke are caught and dropped, so callers cannot
	/// tell whether the action ran.
	/// </summary>
	private void SafeInvoke(Action action)
	{
		try
		{
			if (this.InvokeRequired)
			{
				this.Invoke(action);
			}
			else
			{
				action();
			}
		}
		catch (Exception)
		{
		}
	}

	/// <summary>
	/// Marshals onto the UI thread, so presenter code can call this from a worker thread.
	/// </summary>
	public void ClearExportProgress()
	{
		SafeInvoke(delegate
		{
			ClearExportProgressOnUIThread();
		});
	}

	/// <summary>
	/// Writes an empty string into the Progress cell of every data row handle from 0 to
	/// DataRowCount - 1 that holds a batch row. With the text empty, ApplyRowStyling's text
	/// fallback finds no match, so such a row can then be coloured only through its ControlState.
	/// </summary>
	private void ClearExportProgressOnUIThread()
	{
		try
		{
			if (GridViewBatch != null)
			{
				for (int i = 0; i <= GridViewBatch.DataRowCount - 1; i++)
				{
					if (GridViewBatch.GetRow(i) is IHeliosCalculationBatchRow)
					{
						GridViewBatch.SetRowCellValue(i, ColCalculationProgress, "");
						// InvalidateRow forces a repaint so RowStyle runs again, and
						// RefreshRowCell redraws the changed cell.
						GridViewBatch.InvalidateRow(i);
						GridViewBatch.RefreshRowCell(i, ColCalculationProgress);
					}
				}
			}
		}
		catch (Exception)
		{
		}
	}

	public void MarkRowsAsNotExported()
	{
		SafeInvoke(delegate
		{
			MarkRowsAsNotExportedOnUIThread();
		});
	}

	private void MarkRowsAsNotExportedOnUIThread()
	{
	}

	/// <summary>
	/// Creates the presenter with this form as its view and loads the calculation groups into it.
	/// Every later step that reads _presenter depends on this having run first.
	/// </summary>
	private void InitializeMVP(Dictionary<string, string> batchCalculationGroups, string heliosViewerSettingsPath)
	{
		_presenter = BatchCalculationFactory.CreatePresenter(this, heliosViewerSettingsPath);
		_presenter.LoadCalculationRows(batchCalculationGroups);
	}

	private void ConfigureForm(HeliosViewerSettings heliosViewerSettings)
	{
		// Settings are stored under CalculationViewerForm.settings and loaded at once. The title
		// then becomes "Calculation Manager - " plus the project name, for example "Calculation
		// Manager - Tower" for a project named Tower.
		this.FormHelpTopicProvider = heliosViewerSettings.ParentFormHelpTopicProvider;
		this.FormSettingsProviderInfo = new Valrefen.Core.ValrefenSettingsProviderInfo(Globals.CompanyNameId, Globals.ProductNameId, Globals.ProductVersion, "Settings", "CalculationViewerForm.settings", true);
		this.LoadSettings();
		_ = BatchCalculationConfiguration.DefaultProjectName;
		string projectName = _presenter.GetProjectName();
		((IBatchCalculationView)this).FormTitle = "Calculation Manager - " + projectName;
	}

	/// <summary>
	/// Runs after InitializeComponent, so options set here override the designer's; for example,
	/// ConfigureGridView turns Editable off and sets the row font.
	/// </summary>
	private void SetupGridControl()
	{
		ConfigureGridView();
		ConfigureColumns();
		SetupTooltips();
	}

	/// <summary>
	/// CheckBoxRowSelect adds a check column for multi-select, whose changes SelectionChanged
	/// reports. With AutoPopulateColumns off, the grid keeps only the five designer columns,
	/// whatever the data source exposes.
	/// </summary>
	private void ConfigureGridView()
	{
		GridView gridViewBatch = GridViewBatch;
		gridViewBatch.OptionsFilter.AllowFilterEditor = true;
		gridViewBatch.OptionsFilter.AllowColumnMRUFilterList = true;
		gridViewBatch.OptionsFilter.AllowMRUFilterList = true;
		gridViewBatch.OptionsFilter.ShowAllTableValuesInFilterPopup = true;
		gridViewBatch.OptionsFilter.UseNewCustomFilterDialog = true;
		gridViewBatch.OptionsCustomization.AllowSort = true;
		gridViewBatch.OptionsCustomization.AllowColumnMoving = true;
		gridViewBatch.OptionsCustomization.AllowColumnResizing = true;
		gridViewBatch.OptionsCustomization.AllowFilter = true;
		gridViewBatch.OptionsView.ShowAutoFilterRow = true;
		gridViewBatch.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never;
		gridViewBatch.OptionsSelection.EnableAppearanceFocusedRow = false;
		gridViewBatch.OptionsSelection.EnableAppearanceHideSelection = false;
		gridViewBatch.OptionsSelection.MultiSelect = true;
		gridViewBatch.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect;
		gridViewBatch.OptionsBehavior.Editable = false;
		gridViewBatch.OptionsBehavior.AutoPopulateColumns = false;
		gridViewBatch.OptionsBehavior.AllowAddRows = DefaultBoolean.True;
		gridViewBatch.OptionsBehavior.AllowDeleteRows = DefaultBoolean.True;
		gridViewBatch.OptionsView.ShowGroupPanel = false;
		gridViewBatch.Appearance.Row.Font = new Font("Segoe UI", 9f, FontStyle.Regular, GraphicsUnit.Point);
		gridViewBatch.Appearance.Row.Options.UseFont = true;
	}

	/// <summary>
	/// Only ColOpenCalculation allows editing, because it hosts the button editor; all data columns
	/// stay read-only.
	/// </summary>
	private void ConfigureColumns()
	{
		ColName.OptionsColumn.AllowEdit = false;
		ColCalculationState.OptionsColumn.AllowEdit = false;
		ColCalculationProgress.OptionsColumn.AllowEdit = false;
		ColOpenCalculation.OptionsColumn.AllowEdit = true;
		ColComments.OptionsColumn.AllowEdit = false;
	}

	/// <summary>
	/// Tooltips go only on the two main buttons; the grid's cell buttons carry their own
	/// EditorButton tooltips.
	/// </summary>
	private void SetupTooltips()
	{
		if (ToolTipInstance != null)
		{
			ToolTipInstance.SetToolTip((Control)(object)ButtonCalculateSelected, "Calculate selected items");
			ToolTipInstance.SetToolTip((Control)(object)ButtonExport, "Export calculated results");
		}
	}

	/// <summary>
	/// RefreshData rereads the data source, and ApplyRowColorIndicators then repaints each row so
	/// RowStyle recomputes its colours. Several update methods fall back to this when a targeted
	/// cell write throws.
	/// </summary>
	public void RefreshGrid()
	{
		if (GridViewBatch != null)
		{
			GridViewBatch.RefreshData();
			ApplyRowColorIndicators();
		}
	}

	/// <summary>
	/// Maps a model row to a grid row handle by reference equality, scanning handles 0 to
	/// DataRowCount - 1, so the cost grows with the number of rows. It returns -1 when the grid or
	/// the row is null, when the row is not found, or when the scan throws; every caller treats -1
	/// as nothing to update.
	/// </summary>
	private int FindVisualRowHandle(IHeliosCalculationBatchRow targetRow)
	{
		if (GridViewBatch == null || targetRow == null)
		{
			return -1;
		}
		try
		{
			for (int i = 0; i <= GridViewBatch.DataRowCount - 1; i++)
			{
				if (GridViewBatch.GetRow(i) is IHeliosCalculationBatchRow heliosCalculationBatchRow && heliosCalculationBatchRow == targetRow)
				{
					return i;
				}
			}
		}
		catch (Exception)
		{
		}
		return -1;
	}

	/// <summary>
	/// Writes progress text into one row's Progress cell and repaints it. A row that is not found
	/// is skipped without notice, and a failing write falls back to a full RefreshGrid.
	/// </summary>
	public void UpdateRowProgress(IHeliosCalculationBatchRow row, string progress)
	{
		int num = FindVisualRowHandle(row);
		if (GridViewBatch == null || num < 0)
		{
			return;
		}
		try
		{
			GridViewBatch.SetRowCellValue(num, ColCalculationProgress, progress);
			GridViewBatch.InvalidateRow(num);
			GridViewBatch.RefreshRowCell(num, ColCalculationProgress);
		}
		catch (Exception)
		{
			((IBatchCalculationView)this).RefreshGrid();
		}
	}

	/// <summary>
	/// ColCalculationState is hidden in the designer (Visible false, VisibleIndex -1), so the value
	/// written here is stored but not shown as a column.
	/// </summary>
	public void UpdateRowState(IHeliosCalculationBatchRow row, string state)
	{
		int num = FindVisualRowHandle(row);
		if (GridViewBatch == null || num < 0)
		{
			return;
		}
		try
		{
			GridViewBatch.SetRowCellValue(num, ColCalculationState, state);
			GridViewBatch.InvalidateRow(num);
			GridViewBatch.RefreshRowCell(num, ColCalculationState);
		}
		catch (Exception)
		{
			((IBatchCalculationView)this).RefreshGrid();
		}
	}

	/// <summary>
	/// rowIndex indexes _presenter.Model.Rows, not the grid. It is turned into a grid handle
	/// through FindVisualRowHandle, so sorting does not misplace the write; for example, rowIndex 3
	/// with the grid sorted by name may land on handle 0. The guard reads _presenter.Model, so a
	/// presenter must exist.
	/// </summary>
	public void UpdateRowCell(int rowIndex, string columnName, object value)
	{
		if (GridViewBatch == null || rowIndex < 0 || rowIndex >= _presenter.Model.Rows.Count)
		{
			return;
		}
		try
		{
			IHeliosCalculationBatchRow targetRow = _presenter.Model.Rows[rowIndex];
			int num = FindVisualRowHandle(targetRow);
			if (num >= 0)
			{
				// A string that matches no column yields null here, and then nothing is written.
				GridColumn gridColumn = GridViewBatch.Columns[columnName];
				if (gridColumn != null)
				{
					GridViewBatch.SetRowCellValue(num, gridColumn, value);
					GridViewBatch.InvalidateRow(num);
					GridViewBatch.RefreshRowCell(num, gridColumn);
				}
			}
		}
		catch (Exception)
		{
			((IBatchCalculationView)this).RefreshGrid();
		}
	}

	/// <summary>
	/// Only invalidates the row so RowStyle recomputes its colours; if that throws, the fallback
	/// repaints every row.
	/// </summary>
	public void UpdateRowColor(int rowIndex)
	{
		if (GridViewBatch == null || rowIndex < 0 || rowIndex >= _presenter.Model.Rows.Count)
		{
			return;
		}
		try
		{
			IHeliosCalculationBatchRow targetRow = _presenter.Model.Rows[rowIndex];
			int num = FindVisualRowHandle(targetRow);
			if (num >= 0)
			{
				GridViewBatch.InvalidateRow(num);
			}
		}
		catch (Exception)
		{
			ApplyRowColorIndicators();
		}
	}

	public void ShowMessage(string message)
	{
		XtraMessageBox.Show(message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
	}

	public void ShowError(string message)
	{
		XtraMessageBox.Show(message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
	}

	public void ShowWarning(string message)
	{
		XtraMessageBox.Show(message, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
	}

	/// <summary>
	/// Unlike the properties above, this has no null guards, so all three controls must exist.
	/// </summary>
	public void EnableControls(bool enabled)
	{
		ButtonCalculateSelected.Enabled = enabled;
		ButtonExport.Enabled = enabled;
		GridControlBatch.Enabled = enabled;
	}

	public void SetProgressVisible(bool visible)
	{
		ProgressBarCalculation.Visible = false;
	}

	/// <summary>
	/// Invalidating every row makes the grid raise RowStyle again, which is where colours are
	/// actually chosen. If that throws, the fallback repeats a full data refresh and layout inside
	/// BeginUpdate and EndUpdate, so the grid repaints once.
	/// </summary>
	public void ApplyRowColorIndicators()
	{
		if (GridViewBatch == null)
		{
			return;
		}
		try
		{
			int num = GridViewBatch.DataRowCount - 1;
			for (int i = 0; i <= num; i++)
			{
				GridViewBatch.InvalidateRow(i);
			}
		}
		catch (Exception)
		{
			GridViewBatch.BeginUpdate();
			try
			{
				GridViewBatch.RefreshData();
				GridViewBatch.Invalidate();
				GridViewBatch.LayoutChanged();
				GridControlBatch.Refresh();
			}
			finally
			{
				GridViewBatch.EndUpdate();
			}
		}
	}

	/// <summary>
	/// Removes the active filter, including conditions typed into the auto-filter row.
	/// </summary>
	public void ClearFilter()
	{
		if (GridViewBatch != null)
		{
			GridViewBatch.ActiveFilter.Clear();
		}
	}

	public void ApplyFilter()
	{
	}

	public void SelectAllRows()
	{
		if (GridViewBatch != null && GridControlBatch.DataSource != null)
		{
			GridViewBatch.SelectAll();
		}
	}

	public void ClearSelection()
	{
		if (GridViewBatch != null)
		{
			GridViewBatch.ClearSelection();
		}
	}

	/// <summary>
	/// Translates DevExpress cell changes into the view's own CellValueChangedEventArgs. Negative
	/// row handles, which DevExpress uses for special rows such as the auto-filter row, are
	/// ignored.
	/// </summary>
	private void GridViewBatch_CellValueChanged(object sender, DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs e)
	{
		if (e.Column != null && e.RowHandle >= 0)
		{
			CellValueChangedEventArgs e2 = new CellValueChangedEventArgs(e.Column.VisibleIndex, e.RowHandle, e.Column.Name, e.Column.FieldName);
			this.CellValueChanged?.Invoke(this, e2);
		}
	}

	/// <summary>
	/// Selection changes reuse the CellValueChanged event with -1 indices and "Selection" as both
	/// names, so subscribers can tell them apart from real cell edits by those values.
	/// </summary>
	private void GridViewBatch_SelectionChanged(object sender, DevExpress.Data.SelectionChangedEventArgs e)
	{
		CellValueChangedEventArgs e2 = new CellValueChangedEventArgs(-1, -1, "Selection", "Selection");
		this.CellValueChanged?.Invoke(this, e2);
	}

	private void GridViewBatch_RowStyle(object sender, RowStyleEventArgs e)
	{
		ApplyRowStyling(e);
	}

	/// <summary>
	/// Colours come from the task's ControlState when the row has a non-null Status, and each of
	/// the five handled states returns at once. Rows with no Status, or with a state outside those
	/// five, fall through to matching the lower-cased Progress text.
	/// </summary>
	private void ApplyRowStyling(RowStyleEventArgs e)
	{
		GridView gridViewBatch = GridViewBatch;
		if (gridViewBatch == null)
		{
			return;
		}
		IHeliosCalculationBatchRow heliosCalculationBatchRow = gridViewBatch.GetRow(e.RowHandle) as IHeliosCalculationBatchRow;
		if (heliosCalculationBatchRow != null && heliosCalculationBatchRow.Status != null)
		{
			switch (heliosCalculationBatchRow.Task.Calculation.ControlState)
			{
			case CalculationControlState.Complete:
				// HighPriority lets these colours override the grid's appearance for selected and
				// focused rows.
				e.HighPriority = true;
				e.Appearance.BackColor = BatchCalculationConfiguration.StateColors.CompleteBackground;
				e.Appearance.ForeColor = BatchCalculationConfiguration.StateColors.CompleteForeground;
				return;
			case CalculationControlState.CompleteWithoutExport:
				e.HighPriority = true;
				e.Appearance.BackColor = BatchCalculationConfiguration.StateColors.CompleteWithoutExportBackground;
				e.Appearance.ForeColor = BatchCalculationConfiguration.StateColors.CompleteWithoutExportForeground;
				return;
			case CalculationControlState.Canceled:
				e.HighPriority = true;
				e.Appearance.BackColor = BatchCalculationConfiguration.StateColors.FailedBackground;
				e.Appearance.ForeColor = BatchCalculationConfiguration.StateColors.FailedForeground;
				return;
			case CalculationControlState.InProgress:
				e.HighPriority = true;
				e.Appearance.BackColor = BatchCalculationConfiguration.StateColors.InProgressBackground;
				e.Appearance.ForeColor = BatchCalculationConfiguration.StateColors.InProgressForeground;
				return;
			case CalculationControlState.None:
				e.HighPriority = true;
				e.Appearance.BackColor = BatchCalculationConfiguration.StateColors.ReadyBackground;
				e.Appearance.ForeColor = BatchCalculationConfiguration.StateColors.ReadyForeground;
				return;
			}
		}
		object rowCellValue = gridViewBatch.GetRowCellValue(e.RowHandle, ColCalculationProgress);
		if (rowCellValue == null)
		{
			return;
		}
		// Matching order matters: the exact completion strings come first, then error or failed,
		// then the in-progress keywords, then the exact ready string. For example, "Direct
		// lighting failed" matches "failed" before "direct" and gets failed colours, while
		// "Radiosity 45%" gets in-progress colours; text that matches nothing keeps the default
		// appearance.
		string text = rowCellValue.ToString().ToLower();
		if (text == "completed" || text == "completed without export")
		{
			e.HighPriority = true;
			e.Appearance.BackColor = BatchCalculationConfiguration.StateColors.CompleteBackground;
			e.Appearance.ForeColor = BatchCalculationConfiguration.StateColors.CompleteForeground;
		}
		else if (text.Contains("error") || text.Contains("failed"))
		{
			e.HighPriority = true;
			e.Appearance.BackColor = BatchCalculationConfiguration.StateColors.FailedBackground;
			e.Appearance.ForeColor = BatchCalculationConfiguration.StateColors.FailedForeground;
		}
		else if (text.Contains("starting") || text.Contains("initializing") || text.Contains("loading") || text.Contains("direct") || text.Contains("radiosity") || text.Contains("daylight") || text.Contains("calculating") || text.Contains("updating") || text.Contains("saving") || text.Contains("%"))
		{
			e.HighPriority = true;
			e.Appearance.BackColor = BatchCalculationConfiguration.StateColors.InProgressBackground;
			e.Appearance.ForeColor = BatchCalculationConfiguration.StateColors.InProgressForeground;
		}
		else if (text == "ready for calculation")
		{
			e.HighPriority = true;
			e.Appearance.BackColor = BatchCalculationConfiguration.StateColors.ReadyBackground;
			e.Appearance.ForeColor = BatchCalculationConfiguration.StateColors.ReadyForeground;
		}
	}

	private void GridViewBatch_DoubleClick(object sender, EventArgs e)
	{
		HandleGridClick(isDoubleClick: true);
	}

	private void GridViewBatch_Click(object sender, EventArgs e)
	{
		HandleGridClick(isDoubleClick: false);
	}

	/// <summary>
	/// A double click acts on any column, but a single click acts only when ColOpenCalculation is
	/// focused, matched by its designer Name. Cancelling takes precedence over opening: a running
	/// row goes to the cancel prompt, an openable row raises CellContentClicked with an empty last
	/// argument, and any other row gets an informational message.
	/// </summary>
	private void HandleGridClick(bool isDoubleClick)
	{
		GridView gridViewBatch = GridViewBatch;
		if (gridViewBatch != null && gridViewBatch.FocusedRowHandle >= 0 && gridViewBatch.FocusedColumn != null && (isDoubleClick || gridViewBatch.FocusedColumn.Name == "ColOpenCalculation") && (gridViewBatch.GetRow(gridViewBatch.FocusedRowHandle) is IHeliosCalculationBatchRow heliosCalculationBatchRow))
		{
			if (IsCalculationCancellable(heliosCalculationBatchRow))
			{
				HandleCancelCalculation(heliosCalculationBatchRow);
				return;
			}
			if (IsCalculationOpenable(heliosCalculationBatchRow))
			{
				CellContentClickEventArgs e = new CellContentClickEventArgs(gridViewBatch.FocusedColumn.VisibleIndex, gridViewBatch.FocusedRowHandle, gridViewBatch.FocusedColumn.Name, "");
				this.CellContentClicked?.Invoke(this, e);
			}
			else
			{
				((IBatchCalculationView)this).ShowMessage("This calculation must be completed before it can be opened.");
			}
		}
	}

	/// <summary>
	/// A null row or a null Status is never openable; otherwise openability depends only on the
	/// task's Status value.
	/// </summary>
	private bool IsCalculationOpenable(IHeliosCalculationBatchRow row)
	{
		if (row == null || row.Status == null)
		{
			return false;
		}
		return (int)row.Task.Status == 2 || (int)row.Task.Status == 5;
	}

	/// <summary>
	/// The presenter decides whether a row is running; without a presenter nothing counts as
	/// running, so nothing is cancellable.
	/// </summary>
	private bool IsCalculationRunning(IHeliosCalculationBatchRow row)
	{
		if (row == null)
		{
			return false;
		}
		return _presenter != null && _presenter.IsCalculationRunning(row);
	}

	private bool IsCalculationCancellable(IHeliosCalculationBatchRow row)
	{
		if (row == null)
		{
			return false;
		}
		return IsCalculationRunning(row);
	}

	/// <summary>
	/// Asks for confirmation first, and only Yes goes on. A true result from CancelCalculation
	/// triggers RefreshGrid so the colours and the painted button update, while false shows a
	/// warning. Any exception, including one from the message box, becomes an error message.
	/// </summary>
	private void HandleCancelCalculation(IHeliosCalculationBatchRow row)
	{
		try
		{
			DialogResult dialogResult = XtraMessageBox.Show($"Are you sure you want to cancel the calculation for '{row.Name}'?{Environment.NewLine}{Environment.NewLine}⚠ WARNING:{Environment.NewLine}  • The calculation process will be terminated immediately{Environment.NewLine}  • All calculation progress will be lost{Environment.NewLine}  • You will NOT be able to run this calculation again{Environment.NewLine}  • The calculation will be marked as cancelled{Environment.NewLine}{Environment.NewLine}This action cannot be undone.", "Cancel Calculation - Confirmation Required", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation);
			if (dialogResult == DialogResult.Yes)
			{
				if (_presenter != null)
				{
					if (_presenter.CancelCalculation(row))
					{
						((IBatchCalculationView)this).RefreshGrid();
					}
					else
					{
						((IBatchCalculationView)this).ShowWarning("Failed to cancel the calculation. The process may have already completed.");
					}
				}
				else
				{
					((IBatchCalculationView)this).ShowError("Cannot cancel calculation - presenter not available.");
				}
			}
		}
		catch (Exception ex)
		{
			((IBatchCalculationView)this).ShowError("Error cancelling calculation: " + ex.Message);
		}
	}

	/// <summary>
	/// Follows the same precedence as HandleGridClick, but works only on the focused row and shows
	/// no message for rows that are neither running nor openable.
	/// </summary>
	private void RepositoryItemButtonEdit_ButtonClick(object sender, ButtonPressedEventArgs e)
	{
		int focusedRowHandle = GridViewBatch.FocusedRowHandle;
		if (focusedRowHandle >= 0 && (GridViewBatch.GetRow(focusedRowHandle) is IHeliosCalculationBatchRow heliosCalculationBatchRow))
		{
			if (IsCalculationCancellable(heliosCalculationBatchRow))
			{
				HandleCancelCalculation(heliosCalculationBatchRow);
				return;
			}
			if (IsCalculationOpenable(heliosCalculationBatchRow))
			{
				CellContentClickEventArgs e2 = new CellContentClickEventArgs(ColOpenCalculation.VisibleIndex, focusedRowHandle, ColOpenCalculation.Name, "");
				this.CellContentClicked?.Invoke(this, e2);
			}
		}
	}

	/// <summary>
	/// Chooses the editor per row. A running row gets a new enabled Cancel button editor; a row
	/// that is null or not openable gets a read-only editor with a disabled Open Rendering button;
	/// an openable row keeps the designer's RepositoryItemButtonEdit. A new repository item is
	/// built each time this event fires for the first two cases.
	/// </summary>
	private void GridViewBatch_CustomRowCellEdit(object sender, CustomRowCellEditEventArgs e)
	{
		if (e.Column == ColOpenCalculation && e.RowHandle >= 0)
		{
			IHeliosCalculationBatchRow heliosCalculationBatchRow = GridViewBatch.GetRow(e.RowHandle) as IHeliosCalculationBatchRow;
			if (heliosCalculationBatchRow != null && IsCalculationCancellable(heliosCalculationBatchRow))
			{
				DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit repositoryItemButtonEdit = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
				repositoryItemButtonEdit.TextEditStyle = TextEditStyles.DisableTextEditor;
				repositoryItemButtonEdit.ReadOnly = false;
				repositoryItemButtonEdit.AutoHeight = false;
				DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit repositoryItemButtonEdit2 = repositoryItemButtonEdit;
				repositoryItemButtonEdit2.Buttons.Clear();
				EditorButton value = new EditorButton(ButtonPredefines.Glyph)
				{
					Caption = "Cancel",
					ToolTip = "Cancel this calculation",
					Enabled = true,
					Width = 120
				};
				repositoryItemButtonEdit2.Buttons.Add(value);
				e.RepositoryItem = repositoryItemButtonEdit2;
			}
			else if (heliosCalculationBatchRow == null || !IsCalculationOpenable(heliosCalculationBatchRow))
			{
				DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit repositoryItemButtonEdit3 = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
				repositoryItemButtonEdit3.TextEditStyle = TextEditStyles.DisableTextEditor;
				repositoryItemButtonEdit3.ReadOnly = true;
				repositoryItemButtonEdit3.AutoHeight = false;
				DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit repositoryItemButtonEdit4 = repositoryItemButtonEdit3;
				repositoryItemButtonEdit4.Buttons.Clear();
				EditorButton value2 = new EditorButton(ButtonPredefines.Glyph)
				{
					Caption = "Open Rendering",
					ToolTip = "Calculation must be completed before opening",
					Enabled = false,
					Width = 120
				};
				repositoryItemButtonEdit4.Buttons.Add(value2);
				e.RepositoryItem = repositoryItemButtonEdit4;
			}
		}
	}

	/// <summary>
	/// Paints the Rendering cell entirely by hand and sets Handled so the grid skips its own
	/// drawing. The running check wins over the openable check, giving a red Cancel, a dark-gray
	/// Open Rendering, or a light-gray Open Rendering. The button is inset 3 px on each side, so a
	/// 150 by 22 cell becomes a 144 by 16 rectangle at (X+3, Y+3), and the text box is 4 px
	/// narrower than that.
	/// </summary>
	private void GridViewBatch_CustomDrawCell(object sender, DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs e)
	{
		if (e.Column == ColOpenCalculation && e.RowHandle >= 0)
		{
			IHeliosCalculationBatchRow row = GridViewBatch.GetRow(e.RowHandle) as IHeliosCalculationBatchRow;
			bool flag = row != null && IsCalculationOpenable(row);
			bool flag2 = row != null && IsCalculationCancellable(row);
			e.Graphics.FillRectangle(new SolidBrush(Color.White), e.Bounds);
			int num = 3;
			Rectangle rectangle = new Rectangle(e.Bounds.X + num, e.Bounds.Y + num, e.Bounds.Width - num * 2, e.Bounds.Height - num * 2);
			Color color;
			Color color2;
			Brush brush;
			string text;
			if (flag2)
			{
				color = Color.FromArgb(220, 53, 69);
				color2 = Color.FromArgb(255, 240, 242);
				brush = new SolidBrush(Color.FromArgb(220, 53, 69));
				text = "Cancel";
			}
			else if (flag)
			{
				color = Color.DarkGray;
				color2 = Color.FromArgb(240, 240, 240);
				brush = new SolidBrush(Color.Black);
				text = "Open Rendering";
			}
			else
			{
				color = Color.LightGray;
				color2 = Color.FromArgb(250, 250, 250);
				brush = new SolidBrush(Color.LightGray);
				text = "Open Rendering";
			}
			e.Graphics.DrawRectangle(new Pen(color, 1f), rectangle);
			e.Graphics.FillRectangle(new SolidBrush(color2), rectangle);
			Rectangle layoutRectangle = new Rectangle(rectangle.X + 2, rectangle.Y, rectangle.Width - 4, rectangle.Height);
			StringFormat stringFormat = new StringFormat
			{
				Alignment = StringAlignment.Center,
				LineAlignment = StringAlignment.Center
			};
			e.Graphics.DrawString(text, e.Appearance.Font, brush, layoutRectangle, stringFormat);
			brush.Dispose();
			stringFormat.Dispose();
			e.Handled = true;
		}
	}

	/// <summary>
	/// Runs before the grid opens the button editor on the Rendering column. Running rows may open
	/// it, openable rows keep the default, rows that are neither are blocked with a message, and
	/// focused handles with no batch row are blocked without one.
	/// </summary>
	private void GridViewBatch_ShowingEditor(object sender, CancelEventArgs e)
	{
		if (GridViewBatch.FocusedColumn == ColOpenCalculation)
		{
			int focusedRowHandle = GridViewBatch.FocusedRowHandle;
			if (focusedRowHandle >= 0)
			{
				IHeliosCalculationBatchRow heliosCalculationBatchRow = GridViewBatch.GetRow(focusedRowHandle) as IHeliosCalculationBatchRow;
				if (heliosCalculationBatchRow != null)
				{
					if (IsCalculationCancellable(heliosCalculationBatchRow))
					{
						e.Cancel = false;
					}
					else if (!IsCalculationOpenable(heliosCalculationBatchRow))
					{
						e.Cancel = true;
						((IBatchCalculationView)this).ShowMessage("This calculation must be completed before it can be opened.");
					}
				}
				else
				{
					e.Cancel = true;
				}
			}
		}
	}

	/// <summary>
	/// The three control handlers only forward to the view events; the checkbox handler passes its
	/// new Checked value.
	/// </summary>
	private void ButtonCalculateSelected_Click(object sender, EventArgs e)
	{
		this.CalculateClicked?.Invoke(this, EventArgs.Empty);
	}

	private void ButtonExport_Click(object sender, EventArgs e)
	{
		this.ExportResultClicked?.Invoke(this, EventArgs.Empty);
	}

	private void CheckBoxAutoExport_CheckedChanged(object sender, EventArgs e)
	{
		this.AutoExportChanged?.Invoke(this, CheckBoxAutoExport.Checked);
	}

	/// <summary>
	/// Subscribers to FormClosingRequested can veto closing by setting Cancel. The veto is checked
	/// before anything is stopped, so a cancelled close leaves tasks and listeners running.
	/// </summary>
	protected override void OnFormClosing(FormClosingEventArgs e)
	{
		FormClosingRequestedEventArgs formClosingRequestedEventArgs = new FormClosingRequestedEventArgs();
		this.FormClosingRequested?.Invoke(this, formClosingRequestedEventArgs);
		if (formClosingRequestedEventArgs.Cancel)
		{
			e.Cancel = true;
			return;
		}
		if (GridViewBatch != null)
		{
			// For every batch row that has a task, this calls EndWithStatus with Stopped, whatever
			// the task's current state, and writes the task to its TaskUpdateFilePath stamped with
			// the assembly version.
			for (int i = 0; i <= GridViewBatch.DataRowCount - 1; i++)
			{
				if (GridViewBatch.GetRow(i) is IHeliosCalculationBatchRow heliosCalculationBatchRow && heliosCalculationBatchRow.Task != null)
				{
					heliosCalculationBatchRow.Task.EndWithStatus(CalculationTaskStatus.Stopped);
					new ValrefenDataContractSerializer<CalculationTask>().SaveFile(AssemblyData.AssemblyVersion, heliosCalculationBatchRow.Task, heliosCalculationBatchRow.Task.TaskUpdateFilePath);
				}
			}
		}
		// The listeners are stopped and the presenter disposed before base.OnFormClosing raises
		// the FormClosing event.
		if (_ModelChangeListener != null)
		{
			_ModelChangeListener.StopListening();
		}
		if (_CalculationProgressListener != null)
		{
			_CalculationProgressListener.StopListening();
		}
		if (_presenter != null)
		{
			_presenter.Dispose();
		}
		base.OnFormClosing(e);
	}

	/// <summary>
	/// Assigning null through the listener properties detaches their event handlers as well as
	/// dropping the references.
	/// </summary>
	protected override void Dispose(bool disposing)
	{
		if (disposing)
		{
			if (_ModelChangeListener != null)
			{
				_ModelChangeListener.StopListening();
				_ModelChangeListener = null;
			}
			if (_CalculationProgressListener != null)
			{
				_CalculationProgressListener.StopListening();
				_CalculationProgressListener = null;
			}
			if (_presenter != null)
			{
				_presenter.Dispose();
			}
		}
		base.Dispose(disposing);
	}

	/// <summary>
	/// Designer layout: the grid fills the form, and the status label and bottom panel dock below
	/// it. ColOpenCalculation has no FieldName, so its cell has no bound value and is shown only
	/// through CustomDrawCell. The spin editor is limited to 1 through 20 with a default of 4, and
	/// the progress bar starts hidden.
	/// </summary>
	[DebuggerStepThrough]
	private void InitializeComponent()
	{
		this.components = new System.ComponentModel.Container();
		this.GridControlBatch = new DevExpress.XtraGrid.GridControl();
		this.GridViewBatch = new DevExpress.XtraGrid.Views.Grid.GridView();
		this.ColName = new DevExpress.XtraGrid.Columns.GridColumn();
		this.ColCalculationState = new DevExpress.XtraGrid.Columns.GridColumn();
		this.ColCalculationProgress = new DevExpress.XtraGrid.Columns.GridColumn();
		this.ColOpenCalculation = new DevExpress.XtraGrid.Columns.GridColumn();
		this.ColComments = new DevExpress.XtraGrid.Columns.GridColumn();
		this.RepositoryItemButtonEdit = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
		this.LabelModelStatus = new System.Windows.Forms.Label();
		this.PanelBottom = new System.Windows.Forms.Panel();
		this.GroupBoxCalculation = new System.Windows.Forms.GroupBox();
		this.SpinEditMaxConcurrent = new DevExpress.XtraEditors.SpinEdit();
		this.LabelMaxConcurrent = new DevExpress.XtraEditors.LabelControl();
		this.ButtonCalculateSelected = new System.Windows.Forms.Button();
		this.GroupBoxExport = new System.Windows.Forms.GroupBox();
		this.ButtonExport = new System.Windows.Forms.Button();
		this.CheckBoxAutoExport = new System.Windows.Forms.CheckBox();
		this.ProgressBarCalculation = new System.Windows.Forms.ProgressBar();
		this.ToolTipInstance = new System.Windows.Forms.ToolTip(this.components);
		((System.ComponentModel.ISupportInitialize)this.GridControlBatch).BeginInit();
		((System.ComponentModel.ISupportInitialize)this.GridViewBatch).BeginInit();
		((System.ComponentModel.ISupportInitialize)this.RepositoryItemButtonEdit).BeginInit();
		((System.ComponentModel.ISupportInitialize)this.SpinEditMaxConcurrent.Properties).BeginInit();
		this.PanelBottom.SuspendLayout();
		this.GroupBoxCalculation.SuspendLayout();
		this.GroupBoxExport.SuspendLayout();
		base.SuspendLayout();
		this.GridControlBatch.Dock = System.Windows.Forms.DockStyle.Fill;
		this.GridControlBatch.Location = new System.Drawing.Point(0, 0);
		this.GridControlBatch.MainView = this.GridViewBatch;
		this.GridControlBatch.Name = "GridControlBatch";
		this.GridControlBatch.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[1] { this.RepositoryItemButtonEdit });
		this.GridControlBatch.Size = new System.Drawing.Size(1200, 420);
		this.GridControlBatch.TabIndex = 0;
		this.GridControlBatch.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[1] { this.GridViewBatch });
		this.GridViewBatch.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[5] { this.ColName, this.ColCalculationState, this.ColCalculationProgress, this.ColOpenCalculation, this.ColComments });
		this.GridViewBatch.GridControl = this.GridControlBatch;
		this.GridViewBatch.Name = "GridViewBatch";
		this.GridViewBatch.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.True;
		this.GridViewBatch.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.True;
		this.GridViewBatch.OptionsView.ShowGroupPanel = false;
		this.GridViewBatch.OptionsView.ShowIndicator = false;
		this.GridViewBatch.OptionsSelection.MultiSelect = true;
		this.GridViewBatch.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect;
		this.GridViewBatch.OptionsView.ShowAutoFilterRow = true;
		this.GridViewBatch.OptionsFilter.AllowFilterEditor = true;
		this.GridViewBatch.OptionsFilter.AllowColumnMRUFilterList = true;
		this.GridViewBatch.OptionsCustomization.AllowFilter = true;
		this.GridViewBatch.OptionsCustomization.AllowSort = true;
		this.GridViewBatch.OptionsFilter.ShowAllTableValuesInFilterPopup = true;
		this.GridViewBatch.OptionsSelection.EnableAppearanceFocusedCell = false;
		this.GridViewBatch.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never;
		this.GridViewBatch.CellValueChanged += new DevExpress.XtraGrid.Views.Base.CellValueChangedEventHandler(GridViewBatch_CellValueChanged);
		this.GridViewBatch.SelectionChanged += new DevExpress.Data.SelectionChangedEventHandler(GridViewBatch_SelectionChanged);
		this.GridViewBatch.RowStyle += new DevExpress.XtraGrid.Views.Grid.RowStyleEventHandler(GridViewBatch_RowStyle);
		this.GridViewBatch.DoubleClick += new System.EventHandler(GridViewBatch_DoubleClick);
		this.GridViewBatch.Click += new System.EventHandler(GridViewBatch_Click);
		this.GridViewBatch.CustomRowCellEdit += new DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventHandler(GridViewBatch_CustomRowCellEdit);
		this.GridViewBatch.CustomDrawCell += new DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventHandler(GridViewBatch_CustomDrawCell);
		this.GridViewBatch.ShowingEditor += new System.ComponentModel.CancelEventHandler(GridViewBatch_ShowingEditor);
		this.ColName.Caption = "Name";
		this.ColName.FieldName = "Name";
		this.ColName.Name = "ColName";
		this.ColName.OptionsColumn.AllowEdit = false;
		this.ColName.OptionsFilter.AllowAutoFilter = true;
		this.ColName.Visible = true;
		this.ColName.VisibleIndex = 0;
		this.ColName.Width = 200;
		this.ColCalculationState.Caption = "Calculation State";
		this.ColCalculationState.FieldName = "CalculationState";
		this.ColCalculationState.Name = "ColCalculationState";
		this.ColCalculationState.OptionsColumn.AllowEdit = false;
		this.ColCalculationState.OptionsFilter.AllowAutoFilter = true;
		this.ColCalculationState.Visible = false;
		this.ColCalculationState.VisibleIndex = -1;
		this.ColCalculationState.Width = 120;
		this.ColCalculationProgress.Caption = "Progress";
		this.ColCalculationProgress.FieldName = "CalculationProgress";
		this.ColCalculationProgress.Name = "ColCalculationProgress";
		this.ColCalculationProgress.OptionsColumn.AllowEdit = false;
		this.ColCalculationProgress.OptionsFilter.AllowAutoFilter = true;
		this.ColCalculationProgress.Visible = true;
		this.ColCalculationProgress.VisibleIndex = 1;
		this.ColCalculationProgress.Width = 200;
		this.ColOpenCalculation.Caption = "Rendering";
		this.ColOpenCalculation.ColumnEdit = this.RepositoryItemButtonEdit;
		this.ColOpenCalculation.Name = "ColOpenCalculation";
		this.ColOpenCalculation.OptionsColumn.AllowEdit = true;
		this.ColOpenCalculation.OptionsFilter.AllowAutoFilter = false;
		this.ColOpenCalculation.Visible = true;
		this.ColOpenCalculation.VisibleIndex = 2;
		this.ColOpenCalculation.Width = 150;
		this.ColComments.Caption = "Comments";
		this.ColComments.FieldName = "Comments";
		this.ColComments.Name = "ColComments";
		this.ColComments.OptionsColumn.AllowEdit = false;
		this.ColComments.OptionsFilter.AllowAutoFilter = true;
		this.ColComments.Visible = true;
		this.ColComments.VisibleIndex = 3;
		this.ColComments.Width = 150;
		this.RepositoryItemButtonEdit.AutoHeight = false;
		this.RepositoryItemButtonEdit.Name = "RepositoryItemButtonEdit";
		this.RepositoryItemButtonEdit.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
		this.RepositoryItemButtonEdit.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
		this.RepositoryItemButtonEdit.Buttons.Add(new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
		{
			Caption = "Open Rendering",
			ToolTip = "Click to open rendering",
			Width = 120
		});
		this.RepositoryItemButtonEdit.ButtonClick += new DevExpress.XtraEditors.Controls.ButtonPressedEventHandler(RepositoryItemButtonEdit_ButtonClick);
		this.LabelModelStatus.BackColor = System.Drawing.Color.LightYellow;
		this.LabelModelStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
		this.LabelModelStatus.Dock = System.Windows.Forms.DockStyle.Bottom;
		this.LabelModelStatus.Font = new System.Drawing.Font("Segoe UI", 10f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
		this.LabelModelStatus.ForeColor = System.Drawing.Color.DarkOrange;
		this.LabelModelStatus.Location = new System.Drawing.Point(0, 385);
		this.LabelModelStatus.Name = "LabelModelStatus";
		this.LabelModelStatus.Padding = new System.Windows.Forms.Padding(8, 5, 8, 5);
		this.LabelModelStatus.Size = new System.Drawing.Size(1200, 35);
		this.LabelModelStatus.TabIndex = 2;
		this.LabelModelStatus.Text = "";
		this.LabelModelStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.LabelModelStatus.Visible = true;
		this.PanelBottom.Controls.Add(this.GroupBoxCalculation);
		this.PanelBottom.Controls.Add(this.GroupBoxExport);
		this.PanelBottom.Controls.Add(this.ProgressBarCalculation);
		this.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
		this.PanelBottom.Location = new System.Drawing.Point(0, 420);
		this.PanelBottom.Name = "PanelBottom";
		this.PanelBottom.Size = new System.Drawing.Size(1200, 80);
		this.PanelBottom.TabIndex = 3;
		this.GroupBoxCalculation.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Bottom;
		this.GroupBoxCalculation.Controls.Add(this.LabelMaxConcurrent);
		this.GroupBoxCalculation.Controls.Add(this.SpinEditMaxConcurrent);
		this.GroupBoxCalculation.Controls.Add(this.ButtonCalculateSelected);
		this.GroupBoxCalculation.Location = new System.Drawing.Point(12, 4);
		this.GroupBoxCalculation.Name = "GroupBoxCalculation";
		this.GroupBoxCalculation.Size = new System.Drawing.Size(400, 46);
		this.GroupBoxCalculation.TabIndex = 0;
		this.GroupBoxCalculation.TabStop = false;
		this.GroupBoxCalculation.Text = "Calculation";
		this.LabelMaxConcurrent.Location = new System.Drawing.Point(200, 20);
		this.LabelMaxConcurrent.Name = "LabelMaxConcurrent";
		this.LabelMaxConcurrent.Size = new System.Drawing.Size(65, 13);
		this.LabelMaxConcurrent.TabIndex = 2;
		this.LabelMaxConcurrent.Text = "Max Parallel:";
		this.SpinEditMaxConcurrent.EditValue = 4m;
		this.SpinEditMaxConcurrent.Location = new System.Drawing.Point(270, 17);
		this.SpinEditMaxConcurrent.Name = "SpinEditMaxConcurrent";
		this.SpinEditMaxConcurrent.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[1]
		{
			new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)
		});
		this.SpinEditMaxConcurrent.Properties.IsFloatValue = false;
		this.SpinEditMaxConcurrent.Properties.Mask.EditMask = "N00";
		this.SpinEditMaxConcurrent.Properties.MaxValue = 20m;
		this.SpinEditMaxConcurrent.Properties.MinValue = 1m;
		this.SpinEditMaxConcurrent.Size = new System.Drawing.Size(70, 20);
		this.SpinEditMaxConcurrent.TabIndex = 1;
		this.ButtonCalculateSelected.Location = new System.Drawing.Point(10, 16);
		this.ButtonCalculateSelected.Name = "ButtonCalculateSelected";
		this.ButtonCalculateSelected.Size = new System.Drawing.Size(180, 24);
		this.ButtonCalculateSelected.TabIndex = 0;
		this.ButtonCalculateSelected.Text = "Calculate Selected";
		this.ButtonCalculateSelected.UseVisualStyleBackColor = true;
		this.ButtonCalculateSelected.Click += new System.EventHandler(ButtonCalculateSelected_Click);
		this.GroupBoxExport.Anchor = System.Windows.Forms.AnchorStyles.Right | System.Windows.Forms.AnchorStyles.Bottom;
		this.GroupBoxExport.Controls.Add(this.ButtonExport);
		this.GroupBoxExport.Controls.Add(this.CheckBoxAutoExport);
		this.GroupBoxExport.Location = new System.Drawing.Point(868, 4);
		this.GroupBoxExport.Name = "GroupBoxExport";
		this.GroupBoxExport.Size = new System.Drawing.Size(320, 46);
		this.GroupBoxExport.TabIndex = 1;
		this.GroupBoxExport.TabStop = false;
		this.GroupBoxExport.Text = "Export";
		this.ButtonExport.Location = new System.Drawing.Point(10, 16);
		this.ButtonExport.Name = "ButtonExport";
		this.ButtonExport.Size = new System.Drawing.Size(150, 24);
		this.ButtonExport.TabIndex = 0;
		this.ButtonExport.Text = "Export Result";
		this.ButtonExport.UseVisualStyleBackColor = true;
		this.ButtonExport.Click += new System.EventHandler(ButtonExport_Click);
		this.CheckBoxAutoExport.AutoSize = true;
		this.CheckBoxAutoExport.Location = new System.Drawing.Point(170, 19);
		this.CheckBoxAutoExport.Name = "CheckBoxAutoExport";
		this.CheckBoxAutoExport.Size = new System.Drawing.Size(140, 17);
		this.CheckBoxAutoExport.TabIndex = 1;
		this.CheckBoxAutoExport.Text = "Auto Export";
		this.CheckBoxAutoExport.UseVisualStyleBackColor = true;
		this.CheckBoxAutoExport.CheckedChanged += new System.EventHandler(CheckBoxAutoExport_CheckedChanged);
		this.ProgressBarCalculation.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.ProgressBarCalculation.Location = new System.Drawing.Point(12, 50);
		this.ProgressBarCalculation.Maximum = 100;
		this.ProgressBarCalculation.Name = "ProgressBarCalculation";
		this.ProgressBarCalculation.Size = new System.Drawing.Size(1176, 23);
		this.ProgressBarCalculation.TabIndex = 2;
		this.ProgressBarCalculation.Visible = false;
		base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
		base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		base.ClientSize = new System.Drawing.Size(1200, 500);
		base.Controls.Add(this.GridControlBatch);
		base.Controls.Add(this.LabelModelStatus);
		base.Controls.Add(this.PanelBottom);
		base.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
		base.MaximizeBox = true;
		base.MinimizeBox = true;
		base.MinimumSize = new System.Drawing.Size(800, 400);
		base.Name = "HeliosCalculationManager";
		base.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
		this.Text = "Calculation Manager";
		((System.ComponentModel.ISupportInitialize)this.GridControlBatch).EndInit();
		((System.ComponentModel.ISupportInitialize)this.GridViewBatch).EndInit();
		((System.ComponentModel.ISupportInitialize)this.RepositoryItemButtonEdit).EndInit();
		((System.ComponentModel.ISupportInitialize)this.SpinEditMaxConcurrent.Properties).EndInit();
		this.PanelBottom.ResumeLayout(false);
		this.GroupBoxCalculation.ResumeLayout(false);
		this.GroupBoxCalculation.PerformLayout();
		this.GroupBoxExport.ResumeLayout(false);
		this.GroupBoxExport.PerformLayout();
		base.ResumeLayout(false);
	}
}
