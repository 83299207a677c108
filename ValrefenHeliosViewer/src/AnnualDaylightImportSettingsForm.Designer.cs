namespace Valrefen.HeliosViewer
{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    internal class AnnualDaylightImportSettingsForm : global::Valrefen.UI.ValrefenForm
    {
        private global::System.ComponentModel.IContainer components;

        public AnnualDaylightImportSettingsForm()
        {
            InitializeComponent();
        }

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

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [global::System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            btnSelectFile = new global::System.Windows.Forms.Button();
            btnCancel = new global::System.Windows.Forms.Button();
            btnOK = new global::System.Windows.Forms.Button();
            lblImportFile = new global::System.Windows.Forms.Label();
            chkImportViews = new global::System.Windows.Forms.CheckBox();
            lblImportSettings = new global::System.Windows.Forms.Label();
            chkImportReportSettings = new global::System.Windows.Forms.CheckBox();
            ValrefenHelpButton1 = new global::Valrefen.UI.ValrefenHelpButton();
            txtFilePath = new global::DevExpress.XtraEditors.MemoEdit();
            Label1 = new global::System.Windows.Forms.Label();
            Label2 = new global::System.Windows.Forms.Label();
            Label3 = new global::System.Windows.Forms.Label();
            Label4 = new global::System.Windows.Forms.Label();
            chkZoomExtents = new global::System.Windows.Forms.CheckBox();
            ((global::System.ComponentModel.ISupportInitialize)txtFilePath.Properties).BeginInit();
            SuspendLayout();
            // 
            // btnSelectFile
            // 
            btnSelectFile.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Right;
            btnSelectFile.Location = new global::System.Drawing.Point(342, 25);
            btnSelectFile.Margin = new global::System.Windows.Forms.Padding(0, 9, 3, 3);
            btnSelectFile.Name = "btnSelectFile";
            btnSelectFile.Size = new global::System.Drawing.Size(30, 50);
            btnSelectFile.TabIndex = 4;
            btnSelectFile.Text = "...";
            btnSelectFile.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
            btnCancel.DialogResult = global::System.Windows.Forms.DialogResult.Cancel;
            btnCancel.Location = new global::System.Drawing.Point(268, 246);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new global::System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 1;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            btnOK.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
            btnOK.DialogResult = global::System.Windows.Forms.DialogResult.OK;
            btnOK.Location = new global::System.Drawing.Point(187, 246);
            btnOK.Name = "btnOK";
            btnOK.Size = new global::System.Drawing.Size(75, 23);
            btnOK.TabIndex = 0;
            btnOK.Text = "OK";
            btnOK.UseVisualStyleBackColor = true;
            // 
            // lblImportFile
            // 
            lblImportFile.AutoSize = true;
            lblImportFile.Location = new global::System.Drawing.Point(9, 9);
            lblImportFile.Name = "lblImportFile";
            lblImportFile.Size = new global::System.Drawing.Size(125, 13);
            lblImportFile.TabIndex = 6;
            lblImportFile.Text = "Import Template from File";
            // 
            // chkImportViews
            // 
            chkImportViews.AutoSize = true;
            chkImportViews.Location = new global::System.Drawing.Point(12, 106);
            chkImportViews.Margin = new global::System.Windows.Forms.Padding(3, 3, 3, 0);
            chkImportViews.Name = "chkImportViews";
            chkImportViews.Size = new global::System.Drawing.Size(54, 17);
            chkImportViews.TabIndex = 7;
            chkImportViews.Text = "Views";
            chkImportViews.UseVisualStyleBackColor = true;
            // 
            // lblImportSettings
            // 
            lblImportSettings.AutoSize = true;
            lblImportSettings.Location = new global::System.Drawing.Point(9, 87);
            lblImportSettings.Margin = new global::System.Windows.Forms.Padding(3, 9, 3, 3);
            lblImportSettings.Name = "lblImportSettings";
            lblImportSettings.Size = new global::System.Drawing.Size(36, 13);
            lblImportSettings.TabIndex = 8;
            lblImportSettings.Text = "Import";
            // 
            // chkImportReportSettings
            // 
            chkImportReportSettings.AutoSize = true;
            chkImportReportSettings.Location = new global::System.Drawing.Point(12, 213);
            chkImportReportSettings.Name = "chkImportReportSettings";
            chkImportReportSettings.Size = new global::System.Drawing.Size(99, 17);
            chkImportReportSettings.TabIndex = 9;
            chkImportReportSettings.Text = "Report Settings";
            chkImportReportSettings.UseVisualStyleBackColor = true;
            // 
            // ValrefenHelpButton1
            // 
            ValrefenHelpButton1.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
            ValrefenHelpButton1.AutoSize = true;
            ValrefenHelpButton1.AutoSizeMode = global::System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            ValrefenHelpButton1.BackColor = global::System.Drawing.Color.Transparent;
            ValrefenHelpButton1.Location = new global::System.Drawing.Point(349, 246);
            ValrefenHelpButton1.Name = "ValrefenHelpButton1";
            ValrefenHelpButton1.ShowParentFormHelp = true;
            ValrefenHelpButton1.Size = new global::System.Drawing.Size(23, 23);
            ValrefenHelpButton1.TabIndex = 2;
            // 
            // txtFilePath
            // 
            txtFilePath.EditValue = "";
            txtFilePath.Location = new global::System.Drawing.Point(12, 25);
            txtFilePath.Margin = new global::System.Windows.Forms.Padding(3, 3, 0, 3);
            txtFilePath.Name = "txtFilePath";
            txtFilePath.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
            txtFilePath.Properties.NullText = "Select an existing Fendavex file to import...";
            txtFilePath.Properties.ReadOnly = true;
            txtFilePath.Size = new global::System.Drawing.Size(331, 50);
            txtFilePath.TabIndex = 14;
            // 
            // Label1
            // 
            Label1.AutoSize = true;
            Label1.Location = new global::System.Drawing.Point(30, 144);
            Label1.Margin = new global::System.Windows.Forms.Padding(21, 1, 3, 2);
            Label1.Name = "Label1";
            Label1.Size = new global::System.Drawing.Size(71, 13);
            Label1.TabIndex = 15;
            Label1.Text = "View Settings";
            // 
            // Label2
            // 
            Label2.AutoSize = true;
            Label2.Location = new global::System.Drawing.Point(30, 161);
            Label2.Margin = new global::System.Windows.Forms.Padding(21, 2, 3, 2);
            Label2.Name = "Label2";
            Label2.Size = new global::System.Drawing.Size(108, 13);
            Label2.TabIndex = 16;
            Label2.Text = "View Display Settings";
            // 
            // Label3
            // 
            Label3.AutoSize = true;
            Label3.Location = new global::System.Drawing.Point(30, 178);
            Label3.Margin = new global::System.Windows.Forms.Padding(21, 2, 3, 2);
            Label3.Name = "Label3";
            Label3.Size = new global::System.Drawing.Size(127, 13);
            Label3.TabIndex = 17;
            Label3.Text = "Calc Points View Settings";
            // 
            // Label4
            // 
            Label4.AutoSize = true;
            Label4.Location = new global::System.Drawing.Point(30, 195);
            Label4.Margin = new global::System.Windows.Forms.Padding(21, 2, 3, 2);
            Label4.Name = "Label4";
            Label4.Size = new global::System.Drawing.Size(117, 13);
            Label4.TabIndex = 18;
            Label4.Text = "Results Settings Library";
            // 
            // chkZoomExtents
            // 
            chkZoomExtents.AutoSize = true;
            chkZoomExtents.Location = new global::System.Drawing.Point(33, 126);
            chkZoomExtents.Margin = new global::System.Windows.Forms.Padding(3, 3, 3, 0);
            chkZoomExtents.Name = "chkZoomExtents";
            chkZoomExtents.Size = new global::System.Drawing.Size(155, 17);
            chkZoomExtents.TabIndex = 19;
            chkZoomExtents.Text = "Zoom Extents (for all views)";
            chkZoomExtents.UseVisualStyleBackColor = true;
            // 
            // AnnualDaylightImportSettingsForm
            // 
            AcceptButton = btnOK;
            AutoScaleDimensions = new global::System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
            CancelButton = btnCancel;
            ClientSize = new global::System.Drawing.Size(384, 281);
            Controls.Add(chkZoomExtents);
            Controls.Add(Label4);
            Controls.Add(Label3);
            Controls.Add(Label2);
            Controls.Add(Label1);
            Controls.Add(txtFilePath);
            Controls.Add(chkImportReportSettings);
            Controls.Add(lblImportSettings);
            Controls.Add(chkImportViews);
            Controls.Add(ValrefenHelpButton1);
            Controls.Add(btnCancel);
            Controls.Add(btnOK);
            Controls.Add(btnSelectFile);
            Controls.Add(lblImportFile);
            FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedDialog;
            Name = "AnnualDaylightImportSettingsForm";
            ShowIcon = false;
            StartPosition = global::System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "Import Settings";
            ((global::System.ComponentModel.ISupportInitialize)txtFilePath.Properties).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        internal global::System.Windows.Forms.Button btnSelectFile;
        internal global::Valrefen.UI.ValrefenHelpButton ValrefenHelpButton1;
        internal global::System.Windows.Forms.Button btnCancel;
        internal global::System.Windows.Forms.Button btnOK;
        internal global::System.Windows.Forms.Label lblImportFile;
        internal global::System.Windows.Forms.CheckBox chkImportViews;
        internal global::System.Windows.Forms.Label lblImportSettings;
        internal global::System.Windows.Forms.CheckBox chkImportReportSettings;
        internal global::DevExpress.XtraEditors.MemoEdit txtFilePath;
        internal global::System.Windows.Forms.Label Label1;
        internal global::System.Windows.Forms.Label Label2;
        internal global::System.Windows.Forms.Label Label3;
        internal global::System.Windows.Forms.Label Label4;
        internal global::System.Windows.Forms.CheckBox chkZoomExtents;
    }
}
