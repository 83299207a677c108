/*
 * Hosts a Helios viewer control in a window for a single lighting environment. The constructor
 * only stores the calculation object, the environment path, the settings and two flags. The Shown
 * handler initializes the viewer, loads the environment and may start a calculation. The Closed
 * handler may write the current view back to disk and then closes the calculation task. While a
 * HeliosStandalone is assigned through the Helios property, its CalculationComplete event is
 * handled here, and with AutoSave on, each finished calculation saves the environment.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using Valrefen.Core;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.HeliosViewer.My.Resources;
using Valrefen.UI;

namespace Valrefen.HeliosViewer
{
    [SupportedOSPlatform("windows")]
    [DesignerGenerated()]
    public class HeliosViewerForm : ValrefenForm
    {
        private HeliosStandalone _Helios;
        /// <summary>
        /// Path of the environment file. The Shown handler opens it, and LoadDisplayInfo looks for
        /// the saved view settings in the same folder.
        /// </summary>
        private string EnvironmentFilePath;
        private HeliosViewerSettings HeliosViewerSettings;
        /// <summary>
        /// When true, the Shown handler calculates as soon as the environment has loaded.
        /// </summary>
        private bool AutoCalc;
        /// <summary>
        /// When true, the environment is saved after each finished calculation and the view is
        /// saved when the form closes.
        /// </summary>
        private bool AutoSave;
        private IContainer components;
        internal ToolStripSeparator ToolStripSeparator9;
        internal HeliosViewer HeliosViewer1;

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
        /// Every assignment must go through this property rather than the field, because the setter
        /// moves the CalculationComplete subscription. Without that, an old instance would keep
        /// calling Helios_CalculationComplete, or a new one would never call it.
        /// </summary>
        private HeliosStandalone Helios
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return _Helios;
            }

            // Synchronized locks on the form instance, so the unsubscribe, swap and subscribe
            // steps run as one unit against concurrent getters and setters.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_Helios is not null)
                {
                    _Helios.CalculationComplete -= new HeliosStandalone.CalculationCompleteEventHandler(Helios_CalculationComplete);
                }

                _Helios = value;
                if (_Helios is not null)
                {
                    _Helios.CalculationComplete += new HeliosStandalone.CalculationCompleteEventHandler(Helios_CalculationComplete);
                }
            }
        }

        public HeliosViewerForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Null or empty arguments are only logged, not rejected, so the form still opens. The
        /// Shown and Closed handlers then check Helios again and return early.
        /// </summary>
        public HeliosViewerForm(HeliosStandalone helios, string environmentFilePath, HeliosViewerSettings heliosViewerSettings, bool autoCalc, bool autoSave)
        {
            InitializeComponent();
            
            if (helios is null)
            {
                "HeliosViewerForm constructor: helios is null".Log();
            }
            
            if (string.IsNullOrEmpty(environmentFilePath))
            {
                "HeliosViewerForm constructor: environmentFilePath is null or empty".Log();
            }
            
            if (heliosViewerSettings is null)
            {
                "HeliosViewerForm constructor: heliosViewerSettings is null, form may not initialize correctly".Log();
            }

            // Uses the property rather than _Helios so the CalculationComplete handler is attached
            // at construction.
            this.Helios = helios;
            this.EnvironmentFilePath = environmentFilePath;
            this.HeliosViewerSettings = heliosViewerSettings;
            this.AutoCalc = autoCalc;
            this.AutoSave = autoSave;

            try
            {
                if (heliosViewerSettings is not null)
                {
                    this.FormHelpTopicProvider = heliosViewerSettings.ParentFormHelpTopicProvider;
                }
                else
                {
                    "HeliosViewerForm constructor: Cannot set FormHelpTopicProvider, heliosViewerSettings is null".Log();
                }
                
                // Settings are read here, before the form is shown. A failure here or in
                // LoadSettings is logged and the form keeps its designer defaults.
                this.FormSettingsProviderInfo = new ValrefenSettingsProviderInfo(Globals.CompanyNameId, Globals.ProductNameId, Globals.ProductVersion, "Settings", "CalculationViewerForm.settings", true);
                this.LoadSettings();
            }
            catch (Exception ex)
            {
                ex.Log("HeliosViewerForm constructor: Exception during initialization");
            }
        }

        private void HeliosViewerForm_Shown(object sender, EventArgs e)
        {
            if (this.Helios is null)
            {
                "HeliosViewerForm_Shown: Helios is null, cannot initialize".Log();
                return;
            }

            try
            {
                // Assigned before any viewer or environment work, so later Helios calls already
                // have the form as their synchronizing object.
                this.Helios.ThreadSyncronizingObject = this;

                var displayInfo = this.LoadDisplayInfo();
                
                if (displayInfo is not null)
                {
                    // Automatic zoom extents is suppressed only when the saved info carries both a
                    // viewpoint and display parameters.
                    if (displayInfo.Viewpoint is not null && displayInfo.DisplayParameters is not null)
                    {
                        displayInfo.DisplayParameters.SuppressAutomaticZoomExtents = true;
                    }
                    
                    if (this.HeliosViewer1 is not null)
                    {
                        this.HeliosViewer1.Initialize(this.Helios, this.HeliosViewerSettings, Globals.Mode.CalculationViewer, displayInfo);
                    }
                    else
                    {
                        "HeliosViewerForm_Shown: HeliosViewer1 is null, cannot initialize".Log();
                    }
                }
                else
                {
                    // در صورتیکه فایل تنظیمات یافت نشود، بدون پارامتر displayInfo مقداردهی اولیه می‌کنیم
                    if (this.HeliosViewer1 is not null)
                    {
                        this.HeliosViewer1.Initialize(this.Helios, this.HeliosViewerSettings, Globals.Mode.CalculationViewer);
                    }
                    else
                    {
                        "HeliosViewerForm_Shown: HeliosViewer1 is null, cannot initialize".Log();
                    }
                }

                // بارگذاری محیط و انجام محاسبه در صورت نیاز
                if (this.Helios.OpenOrLoadEnvironment(this.EnvironmentFilePath, true))
                {
                    // With no saved info, or saved info whose ViewpointType is None, nothing is
                    // applied. A view saved by the Closed handler is always written with None, so
                    // reopening it takes this no-op path.
                    this.ApplyDefaultViewPointType(displayInfo?.ViewpointType ?? DefaultView.None);
                    
                    if (this.AutoCalc)
                    {
                        try
                        {
                            // The calculation has its own try block, so a failed calculation is
                            // logged without skipping the DPI step that follows.
                            this.Helios.Calculate();
                        }
                        catch (Exception exCalc)
                        {
                            exCalc.Log("HeliosViewerForm_Shown: Exception during auto-calculation");
                        }
                    }

                    // رفرش فرم هنگام استفاده از تنظیمات بزرگ‌نمایی بالاتر از 100٪
                    if (this.DpiFactor != 1f)
                    {
                        // Growing and then shrinking the height by one pixel leaves the size
                        // unchanged but raises two resize passes.
                        this.Height += 1;
                        this.Height -= 1;
                    }
                }
                else
                {
                    $"HeliosViewerForm_Shown: Failed to load environment from '{EnvironmentFilePath}'".Log();
                }
            }
            catch (Exception exShowEvent)
            {
                exShowEvent.Log("HeliosViewerForm_Shown: Exception during form shown event");
            }
        }

        /// <summary>
        /// Only the None value is filtered out here. Every other DefaultView is passed to the
        /// viewer with the second argument true.
        /// </summary>
        private void ApplyDefaultViewPointType(DefaultView viewpointType)
        {
            if (viewpointType == DefaultView.None)
            {
                return;
            }
            HeliosViewer1.Viewer.SetDefaultView(viewpointType, true);
        }

        private void HeliosViewerForm_Closed(object sender, EventArgs e)
        {
            if (this.Helios is null)
            {
                "HeliosViewerForm_Closed: Helios is null".Log();
                return;
            }

            // Without an environment folder there is nowhere to write DisplayInfo.settings, so the
            // handler stops before the save and before the task close.
            if (this.Helios.EnvironmentFolderPath.IsNullOrEmpty())
            {
                "HeliosViewerForm_Closed: EnvironmentFolderPath is null or empty".Log();
                return;
            }

            if (this.AutoSave)
            {
                try
                {
                    if (this.HeliosViewer1 is null)
                    {
                        "HeliosViewerForm_Closed: HeliosViewer1 is null, cannot save display info".Log();
                        return;
                    }

                    if (this.HeliosViewer1.Display is null || this.HeliosViewer1.Viewer is null)
                    {
                        "HeliosViewerForm_Closed: Display or Viewer is null, cannot save display info".Log();
                        return;
                    }

                    // Captures the current display, renderer settings and viewpoint. ViewpointType
                    // None makes the next Shown keep this exact viewpoint rather than snapping to
                    // a preset view, and navigation is always stored as Walk.
                    var displayInfo = new DisplayInfo(this.HeliosViewer1.Display, this.HeliosViewer1.Viewer.ViewRenderer.DisplaySettings, this.HeliosViewer1.Viewer.Viewpoint)
                    {
                        ViewpointType = DefaultView.None,
                        NavigationType = NavigationMode.Walk
                    };
                    
                    displayInfo.Save(Path.Combine(this.Helios.EnvironmentFolderPath, "DisplayInfo.settings"));
                }
                catch (Exception ex)
                {
                    ex.Log("HeliosViewerForm_Closed: Exception saving display info");
                }
            }

            // Runs whether or not AutoSave is set: the progress state is reset, then the task is
            // closed and the update file written, in that order.
            this.Helios.Calculation.ProgressState = CalculationProgressState.None;

            if (this.Helios.Task is not null)
            {
                this.Helios.Task.Close();
                this.Helios.WriteCalculationTaskUpdateFile();
            }
        }

        private void Helios_CalculationComplete()
        {
            // The license is unlocked only when the parent product id equals this exact literal;
            // the comparison is ordinal and case-sensitive.
            if (Globals.ParentProductNameId == "AGI32")
            {
                Globals.License.Unlock();
            }

            if (AutoSave)
            {
                // Runs for every finished calculation while AutoSave is set, including the one
                // started by AutoCalc in the Shown handler.
                this.Helios.SaveEnvironment();
            }
        }

        private void HeliosViewer1_TitleChanged(object sender, EventArgs e)
        {
            Text = HeliosViewer1.Title;

            if (HeliosViewerSettings?.Icon is not null)
            {
                // Each title change rebuilds the icon from a fresh bitmap handle, so the icon
                // follows the current settings or daylighting state.
                Icon = System.Drawing.Icon.FromHandle(HeliosViewerSettings.Icon.GetHicon());
            }
            else
            {
                Icon = System.Drawing.Icon.FromHandle(GetDefaultIcon().GetHicon());
            }
        }

        /// <summary>
        /// Checked in order: daylight and electric both enabled, then daylight only. Electric
        /// alone, neither, or a missing Helios or CalculationSettings all fall to the default icon,
        /// because each null-conditional reads as false.
        /// </summary>
        private Bitmap GetDefaultIcon()
        {
            if ((Helios?.CalculationSettings?.Daylighting.DaylightEnabled ?? false) && (Helios?.CalculationSettings?.Daylighting.ElectricEnabled ?? false))
            {
                return Resources.DaylightingElectricEnabled_Small;
            }
            else if (Helios?.CalculationSettings?.Daylighting.DaylightEnabled ?? false)
            {
                return Resources.DaylightingEnabled_Small;
            }
            else
            {
                return Resources.DefaultFormIcon_Small;
            }
        }

        /// <summary>
        /// Reads from the folder that holds the environment file, so an environment file in folder
        /// F is matched with F\DisplayInfo.settings. Null means no saved view, and the caller then
        /// initializes the viewer without display info.
        /// </summary>
        private DisplayInfo LoadDisplayInfo()
        {
            if (EnvironmentFilePath.IsNullOrEmpty())
            {
                return null;
            }

            var filePath = Path.Combine(Path.GetDirectoryName(EnvironmentFilePath), "DisplayInfo.settings");
            if (File.Exists(filePath))
            {
                // The serializer logs a file it cannot read and returns null; that counts as a
                // missing settings file, so the Shown handler still initializes the viewer.
                return new ValrefenDataContractSerializer<DisplayInfo>().LoadFile(filePath, null)?.DataObject;
            }
            else
            {
                return null;
            }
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
                // The base dispose sits in finally so it still runs if disposing the designer
                // components throws.
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Builds the controls and attaches every handler this form uses, apart from
        /// CalculationComplete. TitleChanged is attached before Title is set to null, and Shown and
        /// Closed are attached last.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            ToolStripSeparator9 = new ToolStripSeparator();
            HeliosViewer1 = new HeliosViewer();
            HeliosViewer1.TitleChanged += new EventHandler(HeliosViewer1_TitleChanged);
            SuspendLayout();
            // 
            // ToolStripSeparator9
            // 
            ToolStripSeparator9.Name = "ToolStripSeparator9";
            ToolStripSeparator9.Size = new System.Drawing.Size(6, 6);
            // 
            // HeliosViewer1
            // 
            HeliosViewer1.Dock = DockStyle.Fill;
            HeliosViewer1.Initialized = false;
            HeliosViewer1.Location = new System.Drawing.Point(0, 0);
            HeliosViewer1.Name = "HeliosViewer1";
            HeliosViewer1.Size = new System.Drawing.Size(784, 562);
            HeliosViewer1.TabIndex = 0;
            HeliosViewer1.Title = null;
            // 
            // HeliosViewerForm
            // 
            AutoScaleDimensions = new SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(784, 562);
            Controls.Add(HeliosViewer1);
            Name = "HeliosViewerForm";
            Text = "Radiosity Solution Viewer";
            Shown += new EventHandler(HeliosViewerForm_Shown);
            Closed += new EventHandler(HeliosViewerForm_Closed);
            ResumeLayout(false);
        }
    }
}
