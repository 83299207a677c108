namespace Valrefen.HeliosViewer
{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    internal class AnnualDaylightReportSettingsForm : global::Valrefen.UI.ValrefenForm
    {
        private global::System.ComponentModel.IContainer components;

        public AnnualDaylightReportSettingsForm()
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
            btnPageSetup = new global::System.Windows.Forms.Button();
            btnCancel = new global::System.Windows.Forms.Button();
            btnOK = new global::System.Windows.Forms.Button();
            btnEditIntroduction = new global::System.Windows.Forms.Button();
            btnEditAterword = new global::System.Windows.Forms.Button();
            txtTitle = new global::DevExpress.XtraEditors.TextEdit();
            btnPrinter = new global::System.Windows.Forms.Button();
            btnFieldFont = new global::System.Windows.Forms.Button();
            btnTitleFont = new global::System.Windows.Forms.Button();
            btnPrintPreview = new global::System.Windows.Forms.Button();
            btnImageSize = new global::System.Windows.Forms.Button();
            ValrefenHelpButton1 = new global::Valrefen.UI.ValrefenHelpButton();
            ((global::System.ComponentModel.ISupportInitialize)txtTitle.Properties).BeginInit();
            SuspendLayout();
            // 
            // btnPageSetup
            // 
            btnPageSetup.Location = new global::System.Drawing.Point(12, 44);
            btnPageSetup.Margin = new global::System.Windows.Forms.Padding(3, 9, 3, 3);
            btnPageSetup.Name = "btnPageSetup";
            btnPageSetup.Size = new global::System.Drawing.Size(120, 23);
            btnPageSetup.TabIndex = 4;
            btnPageSetup.Text = "Page Setup...";
            btnPageSetup.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
            btnCancel.DialogResult = global::System.Windows.Forms.DialogResult.Cancel;
            btnCancel.Location = new global::System.Drawing.Point(280, 166);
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
            btnOK.Location = new global::System.Drawing.Point(199, 166);
            btnOK.Name = "btnOK";
            btnOK.Size = new global::System.Drawing.Size(75, 23);
            btnOK.TabIndex = 0;
            btnOK.Text = "OK";
            btnOK.UseVisualStyleBackColor = true;
            // 
            // btnEditIntroduction
            // 
            btnEditIntroduction.Location = new global::System.Drawing.Point(138, 44);
            btnEditIntroduction.Margin = new global::System.Windows.Forms.Padding(3, 9, 3, 3);
            btnEditIntroduction.Name = "btnEditIntroduction";
            btnEditIntroduction.Size = new global::System.Drawing.Size(120, 23);
            btnEditIntroduction.TabIndex = 6;
            btnEditIntroduction.Text = "Edit Introduction...";
            btnEditIntroduction.UseVisualStyleBackColor = true;
            // 
            // btnEditAterword
            // 
            btnEditAterword.Location = new global::System.Drawing.Point(138, 73);
            btnEditAterword.Name = "btnEditAterword";
            btnEditAterword.Size = new global::System.Drawing.Size(120, 23);
            btnEditAterword.TabIndex = 7;
            btnEditAterword.Text = "Edit Conclusion...";
            btnEditAterword.UseVisualStyleBackColor = true;
            // 
            // txtTitle
            // 
            txtTitle.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Left | global::System.Windows.Forms.AnchorStyles.Right;
            txtTitle.Location = new global::System.Drawing.Point(12, 12);
            txtTitle.Name = "txtTitle";
            txtTitle.Properties.NullValuePrompt = "Report Title";
            txtTitle.Properties.NullValuePromptShowForEmptyValue = true;
            txtTitle.Size = new global::System.Drawing.Size(372, 20);
            txtTitle.TabIndex = 3;
            // 
            // btnPrinter
            // 
            btnPrinter.Location = new global::System.Drawing.Point(12, 73);
            btnPrinter.Name = "btnPrinter";
            btnPrinter.Size = new global::System.Drawing.Size(120, 23);
            btnPrinter.TabIndex = 5;
            btnPrinter.Text = "Printer...";
            btnPrinter.UseVisualStyleBackColor = true;
            // 
            // btnFieldFont
            // 
            btnFieldFont.Location = new global::System.Drawing.Point(264, 73);
            btnFieldFont.Name = "btnFieldFont";
            btnFieldFont.Size = new global::System.Drawing.Size(120, 23);
            btnFieldFont.TabIndex = 9;
            btnFieldFont.Text = "Field Font...";
            btnFieldFont.UseVisualStyleBackColor = true;
            // 
            // btnTitleFont
            // 
            btnTitleFont.Location = new global::System.Drawing.Point(264, 44);
            btnTitleFont.Margin = new global::System.Windows.Forms.Padding(3, 9, 3, 3);
            btnTitleFont.Name = "btnTitleFont";
            btnTitleFont.Size = new global::System.Drawing.Size(120, 23);
            btnTitleFont.TabIndex = 8;
            btnTitleFont.Text = "Title Font...";
            btnTitleFont.UseVisualStyleBackColor = true;
            // 
            // btnPrintPreview
            // 
            btnPrintPreview.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left;
            btnPrintPreview.DialogResult = global::System.Windows.Forms.DialogResult.Retry;
            btnPrintPreview.Location = new global::System.Drawing.Point(12, 166);
            btnPrintPreview.Name = "btnPrintPreview";
            btnPrintPreview.Size = new global::System.Drawing.Size(120, 23);
            btnPrintPreview.TabIndex = 10;
            btnPrintPreview.Text = "Print Preview...";
            btnPrintPreview.UseVisualStyleBackColor = true;
            // 
            // btnImageSize
            // 
            btnImageSize.Location = new global::System.Drawing.Point(264, 102);
            btnImageSize.Name = "btnImageSize";
            btnImageSize.Size = new global::System.Drawing.Size(120, 23);
            btnImageSize.TabIndex = 11;
            btnImageSize.Text = "Image Resolution...";
            btnImageSize.UseVisualStyleBackColor = true;
            // 
            // ValrefenHelpButton1
            // 
            ValrefenHelpButton1.Anchor = global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Right;
            ValrefenHelpButton1.AutoSize = true;
            ValrefenHelpButton1.AutoSizeMode = global::System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            ValrefenHelpButton1.BackColor = global::System.Drawing.Color.Transparent;
            ValrefenHelpButton1.Location = new global::System.Drawing.Point(361, 166);
            ValrefenHelpButton1.Name = "ValrefenHelpButton1";
            ValrefenHelpButton1.ShowParentFormHelp = true;
            ValrefenHelpButton1.Size = new global::System.Drawing.Size(23, 23);
            ValrefenHelpButton1.TabIndex = 2;
            // 
            // AnnualDaylightReportSettingsForm
            // 
            AcceptButton = btnOK;
            AutoScaleDimensions = new global::System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
            CancelButton = btnCancel;
            ClientSize = new global::System.Drawing.Size(396, 201);
            Controls.Add(btnImageSize);
            Controls.Add(btnPrintPreview);
            Controls.Add(btnFieldFont);
            Controls.Add(btnTitleFont);
            Controls.Add(btnPrinter);
            Controls.Add(txtTitle);
            Controls.Add(btnEditAterword);
            Controls.Add(btnEditIntroduction);
            Controls.Add(ValrefenHelpButton1);
            Controls.Add(btnCancel);
            Controls.Add(btnOK);
            Controls.Add(btnPageSetup);
            FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedDialog;
            Name = "AnnualDaylightReportSettingsForm";
            ShowIcon = false;
            Text = "Report Settings";
            ((global::System.ComponentModel.ISupportInitialize)txtTitle.Properties).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        internal global::System.Windows.Forms.Button btnPageSetup;
        internal global::Valrefen.UI.ValrefenHelpButton ValrefenHelpButton1;
        internal global::System.Windows.Forms.Button btnCancel;
        internal global::System.Windows.Forms.Button btnOK;
        internal global::System.Windows.Forms.Button btnEditIntroduction;
        internal global::System.Windows.Forms.Button btnEditAterword;
        internal global::DevExpress.XtraEditors.TextEdit txtTitle;
        internal global::System.Windows.Forms.Button btnPrinter;
        internal global::System.Windows.Forms.Button btnFieldFont;
        internal global::System.Windows.Forms.Button btnTitleFont;
        internal global::System.Windows.Forms.Button btnPrintPreview;
        internal global::System.Windows.Forms.Button btnImageSize;
    }
}
