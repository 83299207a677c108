/*
 * Runs the annual daylight window: a viewer docked beside a list of named views, each storing a
 * viewpoint and display settings with a sample and a metric. When the form is shown the licence is
 * checked and the environment opened, and only a successful open loads the views from a settings
 * file beside the environment. Each edit (add, rename, remove, import, report title) builds a new
 * Data through its With methods and then refills the list through UpdateViews, whose selection
 * change moves the viewer. On close the data is written back, but only when an environment was
 * initialized.
 */
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using Valrefen.Core;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.UI;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Main window of the annual daylight mode: the viewer with the saved views of the environment,
    /// their options, and the import and report settings.
    /// </summary>
    [SupportedOSPlatform("windows")]
    [DesignerGenerated()]
    internal class AnnualDaylightForm : ValrefenForm
    {
        /// <summary>
        /// Set only by the three-argument constructor; the parameterless one leaves Helios,
        /// EnvironmentFilePath and HeliosViewerSettings null.
        /// </summary>
        private HeliosStandalone Helios;
        private string EnvironmentFilePath;
        private HeliosViewerSettings HeliosViewerSettings;
        private IContainer components;
        internal HeliosViewer HeliosViewer1;
        internal Panel pnlViews;
        internal ListBox lstViews;
        internal AnnualDaylightViewOptionsSettingsEditor ViewOptionsEditor;
        internal FlowLayoutPanel pnlViewCommands;
        internal Button btnAddView;
        internal Button btnRemoveView;
        internal Button btnImportSettings;
        internal Button btnReportSettings;

        /// <summary>
        /// Builds only the controls; OpenEnvironment and DataFilePath depend on the fields that the
        /// other constructor sets.
        /// </summary>
        public AnnualDaylightForm()
        {
            InitializeComponent();
        }

        public AnnualDaylightForm(HeliosStandalone helios, string environmentFilePath, HeliosViewerSettings heliosViewerSettings)
        {
            InitializeComponent();

            Helios = helios;
            EnvironmentFilePath = environmentFilePath;
            HeliosViewerSettings = heliosViewerSettings;
            FormHelpTopicProvider = heliosViewerSettings.ParentFormHelpTopicProvider;
            // The provider info is assigned before LoadSettings, the constructor's last step.
            FormSettingsProviderInfo = new ValrefenSettingsProviderInfo(Globals.CompanyNameId, Globals.ProductNameId, Globals.ProductVersion, Globals.SettingsFolderPath, Globals.AnnualDaylightApplicationSettingsFileName, true);
            LoadSettings();
        }

        /// <summary>
        /// Has nothing to do; control texts stay as InitializeComponent sets them.
        /// </summary>
        public override void Localize()
        {
        }

        public override IEnumerable<Control> AutoScaleControls
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// The saved views of the environment.
        /// </summary>
        internal AnnualDaylightData Data { get; set; } = new AnnualDaylightData();

        /// <summary>
        /// The views are kept beside the environment file, as its DisplayInfo.settings is.
        /// </summary>
        internal string DataFilePath => Path.Combine(Path.GetDirectoryName(EnvironmentFilePath), Globals.AnnualDaylightDataSettingsFileName);

        private void AnnualDaylightForm_Shown(object sender, EventArgs e)
        {
            // The licence of this mode is checked before the environment opens.
            Globals.License.LoadExisting();
            Globals.License.RenewSilently();
            if (!Globals.License.IsActive)
            {
                Globals.ShowInvalidLicenseMessage();
                // Returning right after Close keeps OpenEnvironment from running for a form that
                // is closing.
                Close();
                return;
            }

            OpenEnvironment();
        }

        /// <summary>
        /// Opens the environment with its calc points, the annual daylight meters, in the viewer,
        /// and its saved views.
        /// </summary>
        internal void OpenEnvironment()
        {
            // The order is fixed: sync object, then viewer initialization in annual daylight mode,
            // then the open; if OpenOrLoadEnvironment returns false the views are never loaded and
            // the list stays empty.
            Helios.ThreadSyncronizingObject = this;
            HeliosViewer1.Initialize(Helios, HeliosViewerSettings, Globals.Mode.AnnualDaylight);
            if (Helios.OpenOrLoadEnvironment(EnvironmentFilePath, true))
            {
                LoadData();
            }
        }

        private void AnnualDaylightForm_Closed(object sender, EventArgs e)
        {
            // The null-conditional and ?? false cover a null Helios; a form closed after a failed
            // licence check or open writes no file.
            if (Helios?.EnvironmentInitialized ?? false)
            {
                new ValrefenDataContractSerializer<AnnualDaylightData> { SerializationMode = Mode.JsonDotNetJson }.SaveFile(AssemblyData.AssemblyVersion, Data, DataFilePath);
            }
        }

        internal void LoadData()
        {
            if (File.Exists(DataFilePath))
            {
                // A missing file, or a load whose DataObject is null, keeps the current Data.
                Data = new ValrefenDataContractSerializer<AnnualDaylightData>().LoadFile(DataFilePath).DataObject ?? Data;
            }

            // Selecting the first view through UpdateViews raises SelectedIndexChanged, which
            // moves the viewer to that view.
            UpdateViews(null);
        }

        /// <summary>
        /// Fills the view list and selects the named view, or the first one.
        /// </summary>
        private void UpdateViews(string selectedName)
        {
            lstViews.BeginUpdate();
            lstViews.Items.Clear();
            // Names are sorted as strings, not by number or insertion: "View 10" comes before
            // "View 2".
            foreach (var name in Data.ViewSettings.Keys.OrderBy(x => x))
            {
                lstViews.Items.Add(name);
            }
            lstViews.EndUpdate();

            // A null name gives 0 and an unknown name gives IndexOf's -1; Math.Min then caps at
            // Count - 1, so an empty list gives Min(0, -1) = -1 and clears the selection.
            var index = selectedName is null ? 0 : lstViews.Items.IndexOf(selectedName);
            lstViews.SelectedIndex = Math.Min(index, lstViews.Items.Count - 1);
            // The editor and Remove stay usable only while a view is selected.
            ViewOptionsEditor.Enabled = lstViews.SelectedIndex >= 0;
            btnRemoveView.Enabled = lstViews.SelectedIndex >= 0;
        }

        /// <summary>
        /// Saves the viewer's current viewpoint as a new view, which shows the annual meters'
        /// illuminance at its display settings' sample.
        /// </summary>
        internal string AddView()
        {
            // Starts at Count + 1 and counts up past taken names: with "View 1" and "View 3"
            // stored, 3 is taken, so the new view becomes "View 4".
            var number = Data.ViewSettings.Count + 1;
            while (Data.ViewSettings.ContainsKey($"View {number}"))
            {
                number += 1;
            }

            var name = $"View {number}";
            Data = Data.WithViewSettings(Data.ViewSettings.Add(name, new AnnualDaylightViewSettings(HeliosViewer1.Viewer.Viewpoint, new AnnualDaylightResultsDisplaySettings().WithMetric(DaylightMetric.Illuminance))));
            UpdateViews(name);
            return name;
        }

        internal void RenameView(string name, string newName)
        {
            // Empty or taken names are refused silently; renaming to the current name counts as
            // taken, so nothing changes.
            if (newName.IsNullOrEmpty() || Data.ViewSettings.ContainsKey(newName))
            {
                return;
            }

            var view = Data.ViewSettings[name];
            // Remove then Add moves the same settings to the new key; UpdateViews re-sorts and
            // selects it under its new name.
            Data = Data.WithViewSettings(Data.ViewSettings.Remove(name).Add(newName, view));
            UpdateViews(newName);
        }

        private void lstViews_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Returns when nothing is selected, as after UpdateViews on an empty list.
            if (lstViews.SelectedItem is not string name)
            {
                return;
            }

            ViewOptionsEditor.txtName.EditValue = name;
            // The index shown is the position in the sorted list, which changes as views are added
            // or renamed.
            ViewOptionsEditor.txtIndex.Value = lstViews.SelectedIndex;

            var viewpoint = Data.ViewSettings[name].Viewpoint;
            // A view without a viewpoint leaves the camera where it is.
            if (viewpoint is not null)
            {
                HeliosViewer1.Viewer.Viewpoint = viewpoint;
                HeliosViewer1.Viewer.Redraw(false);
            }

            // The view's sample and metric are the viewer's display's, so the annual meter values
            // of that sample are drawn.
            if (Data.ViewSettings[name].DisplaySettings is { } display && HeliosViewer1.Initialized)
            {
                HeliosViewer1.Display.Sample = display.Sample;
                HeliosViewer1.Display.CalcPointsMetric = display.Metric.ToMetric();
            }
        }

        private void txtName_Validated(object sender, EventArgs e)
        {
            if (lstViews.SelectedItem is string name)
            {
                // Validated fires when the name box loses focus, so RenameView often gets an
                // unchanged name and returns without changes.
                RenameView(name, Conversions.ToString(ViewOptionsEditor.txtName.EditValue));
            }
        }

        private void btnAddView_Click(object sender, EventArgs e)
        {
            AddView();
        }

        private void btnRemoveView_Click(object sender, EventArgs e)
        {
            if (lstViews.SelectedItem is string name)
            {
                // Afterwards the first remaining view is selected, whichever view was removed.
                Data = Data.WithViewSettings(Data.ViewSettings.Remove(name));
                UpdateViews(null);
            }
        }

        private void btnImportSettings_Click(object sender, EventArgs e)
        {
            using (var dialog = new AnnualDaylightImportSettingsForm())
            {
                dialog.FormHelpTopicProvider = HeliosViewerSettings.ParentFormHelpTopicProvider;
                // The dialog's Select File button is wired here: it fills the path box from an
                // OpenFileDialog owned by the dialog.
                dialog.btnSelectFile.Click += (s, args) =>
                {
                    using (var openFileDialog = new OpenFileDialog { Filter = "Settings Files (*.settings)|*.settings|All Files (*.*)|*.*" })
                    {
                        if (openFileDialog.ShowDialog(dialog) == DialogResult.OK)
                        {
                            dialog.txtFilePath.EditValue = openFileDialog.FileName;
                        }
                    }
                };

                // The import runs only on OK with a path to an existing file; zooming to extents
                // follows the import.
                if (dialog.ShowDialog(this) == DialogResult.OK && File.Exists(Conversions.ToString(dialog.txtFilePath.EditValue)))
                {
                    ImportSettings(Conversions.ToString(dialog.txtFilePath.EditValue), dialog.chkImportViews.Checked, dialog.chkImportReportSettings.Checked);
                    if (dialog.chkZoomExtents.Checked)
                    {
                        HeliosViewer1.Viewer.ZoomExtents(true);
                    }
                }
            }
        }

        /// <summary>
        /// Takes the views and the report title of another file; views of the same name are replaced.
        /// </summary>
        internal void ImportSettings(string filePath, bool importViews, bool importReportSettings)
        {
            var imported = new ValrefenDataContractSerializer<AnnualDaylightData>().LoadFile(filePath).DataObject;
            // A file that loads to no data leaves Data and the list unchanged.
            if (imported is null)
            {
                return;
            }

            if (importViews)
            {
                // SetItems overwrites views whose names already exist and keeps the others.
                Data = Data.WithViewSettings(Data.ViewSettings.SetItems(imported.ViewSettings));
            }

            if (importReportSettings)
            {
                // Importing report settings copies only Name.
                Data = Data.WithName(imported.Name);
            }

            // The first view is reselected even when only the title changed.
            UpdateViews(null);
        }

        private void btnReportSettings_Click(object sender, EventArgs e)
        {
            using (var dialog = new AnnualDaylightReportSettingsForm())
            {
                dialog.FormHelpTopicProvider = HeliosViewerSettings.ParentFormHelpTopicProvider;
                // The dialog starts from the current title; only OK writes it back.
                dialog.txtTitle.EditValue = Data.Name;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    Data = Data.WithName(Conversions.ToString(dialog.txtTitle.EditValue));
                }
            }
        }

        private void HeliosViewer1_TitleChanged(object sender, EventArgs e)
        {
            Text = HeliosViewer1.Title;
        }

        [DebuggerNonUserCode()]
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

        /// <summary>
        /// Docking runs in reverse order of adding, so pnlViews, added last, takes the left edge
        /// and the viewer fills the rest; inside pnlViews the options editor sits at the very
        /// bottom, the command bar above it, and the list fills the remaining space.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            HeliosViewer1 = new HeliosViewer();
            pnlViews = new Panel();
            lstViews = new ListBox();
            ViewOptionsEditor = new AnnualDaylightViewOptionsSettingsEditor();
            pnlViewCommands = new FlowLayoutPanel();
            btnAddView = new Button();
            btnRemoveView = new Button();
            btnImportSettings = new Button();
            btnReportSettings = new Button();
            pnlViews.SuspendLayout();
            pnlViewCommands.SuspendLayout();
            SuspendLayout();
            // 
            // HeliosViewer1
            // 
            HeliosViewer1.Dock = DockStyle.Fill;
            HeliosViewer1.Initialized = false;
            HeliosViewer1.Name = "HeliosViewer1";
            HeliosViewer1.TabIndex = 0;
            HeliosViewer1.Title = null;
            HeliosViewer1.TitleChanged += new EventHandler(HeliosViewer1_TitleChanged);
            // 
            // pnlViews
            // 
            pnlViews.Controls.Add(lstViews);
            pnlViews.Controls.Add(pnlViewCommands);
            pnlViews.Controls.Add(ViewOptionsEditor);
            pnlViews.Dock = DockStyle.Left;
            pnlViews.Name = "pnlViews";
            pnlViews.Size = new System.Drawing.Size(212, 562);
            pnlViews.TabIndex = 1;
            // 
            // lstViews
            // 
            lstViews.Dock = DockStyle.Fill;
            lstViews.Name = "lstViews";
            lstViews.TabIndex = 0;
            lstViews.SelectedIndexChanged += new EventHandler(lstViews_SelectedIndexChanged);
            // 
            // pnlViewCommands
            // 
            pnlViewCommands.AutoSize = true;
            pnlViewCommands.Controls.Add(btnAddView);
            pnlViewCommands.Controls.Add(btnRemoveView);
            pnlViewCommands.Controls.Add(btnImportSettings);
            pnlViewCommands.Controls.Add(btnReportSettings);
            pnlViewCommands.Dock = DockStyle.Bottom;
            pnlViewCommands.Name = "pnlViewCommands";
            pnlViewCommands.TabIndex = 1;
            // 
            // ViewOptionsEditor
            // 
            ViewOptionsEditor.Dock = DockStyle.Bottom;
            ViewOptionsEditor.Name = "ViewOptionsEditor";
            ViewOptionsEditor.TabIndex = 2;
            ViewOptionsEditor.txtName.Validated += new EventHandler(txtName_Validated);
            // 
            // btnAddView
            // 
            btnAddView.Name = "btnAddView";
            btnAddView.Size = new System.Drawing.Size(100, 23);
            btnAddView.TabIndex = 0;
            btnAddView.Text = "Add View";
            btnAddView.UseVisualStyleBackColor = true;
            btnAddView.Click += new EventHandler(btnAddView_Click);
            // 
            // btnRemoveView
            // 
            btnRemoveView.Name = "btnRemoveView";
            btnRemoveView.Size = new System.Drawing.Size(100, 23);
            btnRemoveView.TabIndex = 1;
            btnRemoveView.Text = "Remove View";
            btnRemoveView.UseVisualStyleBackColor = true;
            btnRemoveView.Click += new EventHandler(btnRemoveView_Click);
            // 
            // btnImportSettings
            // 
            btnImportSettings.Name = "btnImportSettings";
            btnImportSettings.Size = new System.Drawing.Size(100, 23);
            btnImportSettings.TabIndex = 2;
            btnImportSettings.Text = "Import...";
            btnImportSettings.UseVisualStyleBackColor = true;
            btnImportSettings.Click += new EventHandler(btnImportSettings_Click);
            // 
            // btnReportSettings
            // 
            btnReportSettings.Name = "btnReportSettings";
            btnReportSettings.Size = new System.Drawing.Size(100, 23);
            btnReportSettings.TabIndex = 3;
            btnReportSettings.Text = "Report...";
            btnReportSettings.UseVisualStyleBackColor = true;
            btnReportSettings.Click += new EventHandler(btnReportSettings_Click);
            // 
            // AnnualDaylightForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(996, 562);
            Controls.Add(HeliosViewer1);
            Controls.Add(pnlViews);
            Name = "AnnualDaylightForm";
            Text = "Annual Daylight";
            Shown += new EventHandler(AnnualDaylightForm_Shown);
            Closed += new EventHandler(AnnualDaylightForm_Closed);
            pnlViewCommands.ResumeLayout(false);
            pnlViews.ResumeLayout(false);
            pnlViews.PerformLayout();
            ResumeLayout(false);
        }
    }
}
