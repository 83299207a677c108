namespace Valrefen.HeliosViewer

{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    partial class AnnualDaylightViewOptionsSettingsEditor : global::System.Windows.Forms.UserControl
    {
        private global::System.ComponentModel.IContainer components;

        // override dispose to clean up the component list.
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
            var resources = new global::System.ComponentModel.ComponentResourceManager(typeof(global::Valrefen.HeliosViewer.AnnualDaylightViewOptionsSettingsEditor));
            pnlDisplayMaximum = new global::System.Windows.Forms.FlowLayoutPanel();
            pnlNameIndex = new global::System.Windows.Forms.Panel();
            txtIndex = new global::Valrefen.UI.ValrefenNumericTextbox();
            labName = new global::DevExpress.XtraEditors.LabelControl();
            txtName = new global::DevExpress.XtraEditors.TextEdit();
            labDescription = new global::DevExpress.XtraEditors.LabelControl();
            txtDescription = new global::DevExpress.XtraEditors.MemoEdit();
            chkReportEnabled = new global::System.Windows.Forms.CheckBox();
            pnlNameIndex.SuspendLayout();
            ((global::System.ComponentModel.ISupportInitialize)txtName.Properties).BeginInit();
            ((global::System.ComponentModel.ISupportInitialize)txtDescription.Properties).BeginInit();
            base.SuspendLayout();
            // 
            // pnlDisplayMaximum
            // 
            pnlDisplayMaximum.AutoSize = true;
            pnlDisplayMaximum.AutoSizeMode = global::System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            pnlDisplayMaximum.FlowDirection = global::System.Windows.Forms.FlowDirection.TopDown;
            pnlDisplayMaximum.Location = new global::System.Drawing.Point(3, 3);
            pnlDisplayMaximum.Margin = new global::System.Windows.Forms.Padding(3, 3, 3, 0);
            pnlDisplayMaximum.Name = "pnlDisplayMaximum";
            pnlDisplayMaximum.Size = new global::System.Drawing.Size(0, 0);
            pnlDisplayMaximum.TabIndex = 103;
            // 
            // pnlNameIndex
            // 
            pnlNameIndex.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Left | global::System.Windows.Forms.AnchorStyles.Right;
            pnlNameIndex.Controls.Add(txtIndex);
            pnlNameIndex.Controls.Add(labName);
            pnlNameIndex.Location = new global::System.Drawing.Point(3, 3);
            pnlNameIndex.Margin = new global::System.Windows.Forms.Padding(3, 0, 3, 0);
            pnlNameIndex.Name = "pnlNameIndex";
            pnlNameIndex.Size = new global::System.Drawing.Size(200, 20);
            pnlNameIndex.TabIndex = 112;
            // 
            // txtIndex
            // 
            txtIndex.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Right;
            txtIndex.BackColor = global::System.Drawing.Color.Transparent;
            txtIndex.BoundingMode = global::Valrefen.Core.ValueBoundingMode.MinAndMaxInclusive;
            txtIndex.DisplayUnits = global::Valrefen.Core.Units.Unitless;
            txtIndex.DisplayValue = 0.0;
            txtIndex.DisplayValueIncrement = 1.0;
            txtIndex.Expression = null;
            txtIndex.Format = "";
            txtIndex.HideText = false;
            txtIndex.Label = "Index";
            txtIndex.LabelBold = false;
            txtIndex.LabelChecked = false;
            txtIndex.LabelMode = global::Valrefen.UI.NumericTextboxLabelMode.TextLabel;
            txtIndex.LabelTextAlign = global::System.Drawing.ContentAlignment.TopLeft;
            txtIndex.LabelTooltip = "";
            txtIndex.LabelVisible = true;
            txtIndex.LabelWidth = 50;
            txtIndex.Location = new global::System.Drawing.Point(100, 0);
            txtIndex.Margin = new global::System.Windows.Forms.Padding(3, 0, 0, 0);
            txtIndex.MaximumValue = 99999.0;
            txtIndex.MinimumSize = new global::System.Drawing.Size(50, 20);
            txtIndex.MinimumValue = 0.0;
            txtIndex.Name = "txtIndex";
            txtIndex.Parameters = (global::System.Collections.Generic.Dictionary<string, double>)resources.GetObject("txtIndex.Parameters");
            txtIndex.Precision = 0;
            txtIndex.PrecisionMode = global::Valrefen.Core.DisplayPrecisionMode.SignificantFigures;
            txtIndex.ReadOnly = false;
            txtIndex.ShowText = true;
            txtIndex.Size = new global::System.Drawing.Size(100, 20);
            txtIndex.TabIndex = 3;
            txtIndex.TextBoxBackColor = global::System.Drawing.SystemColors.Window;
            txtIndex.TextOverride = null;
            txtIndex.TextOverrideEnabled = false;
            txtIndex.UnitsVisible = false;
            txtIndex.UnitsWidth = 30;
            txtIndex.Value = 0.0;
            txtIndex.ValueBold = false;
            txtIndex.ValueMode = global::Valrefen.UI.NumericTextboxValueMode.GenericText;
            txtIndex.ValueUnits = global::Valrefen.Core.Units.Unitless;
            txtIndex.ValueUpdateDelayInterval = 1000;
            txtIndex.ValueUpdateMode = global::Valrefen.UI.ValueUpdateMode.Textbox_LostFocus_Changed;
            txtIndex.ValueVisible = true;
            txtIndex.ValueWidth = 50;
            txtIndex.Writeable = true;
            // 
            // labName
            // 
            labName.Location = new global::System.Drawing.Point(3, 3);
            labName.Margin = new global::System.Windows.Forms.Padding(0, 0, 3, 0);
            labName.Name = "labName";
            labName.Size = new global::System.Drawing.Size(27, 13);
            labName.TabIndex = 108;
            labName.Text = "Name";
            // 
            // txtName
            // 
            txtName.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Left | global::System.Windows.Forms.AnchorStyles.Right;
            txtName.Location = new global::System.Drawing.Point(3, 26);
            txtName.Margin = new global::System.Windows.Forms.Padding(3, 3, 3, 9);
            txtName.Name = "txtName";
            txtName.Size = new global::System.Drawing.Size(200, 20);
            txtName.TabIndex = 0;
            // 
            // labDescription
            // 
            labDescription.Location = new global::System.Drawing.Point(6, 58);
            labDescription.Margin = new global::System.Windows.Forms.Padding(6, 3, 3, 0);
            labDescription.Name = "labDescription";
            labDescription.Size = new global::System.Drawing.Size(53, 13);
            labDescription.TabIndex = 109;
            labDescription.Text = "Description";
            // 
            // txtDescription
            // 
            txtDescription.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Left | global::System.Windows.Forms.AnchorStyles.Right;
            txtDescription.Location = new global::System.Drawing.Point(3, 74);
            txtDescription.Margin = new global::System.Windows.Forms.Padding(3, 3, 3, 12);
            txtDescription.Name = "txtDescription";
            txtDescription.Size = new global::System.Drawing.Size(200, 48);
            txtDescription.TabIndex = 1;
            // 
            // chkReportEnabled
            // 
            chkReportEnabled.AutoSize = true;
            chkReportEnabled.Location = new global::System.Drawing.Point(3, 137);
            chkReportEnabled.Name = "chkReportEnabled";
            chkReportEnabled.Size = new global::System.Drawing.Size(107, 17);
            chkReportEnabled.TabIndex = 2;
            chkReportEnabled.Text = "Include in Report";
            chkReportEnabled.UseVisualStyleBackColor = true;
            // 
            // AnnualDaylightViewOptionsSettingsEditor
            // 
            AutoScaleDimensions = new global::System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(pnlDisplayMaximum);
            Controls.Add(pnlNameIndex);
            Controls.Add(txtName);
            Controls.Add(chkReportEnabled);
            Controls.Add(labDescription);
            Controls.Add(txtDescription);
            Name = "AnnualDaylightViewOptionsSettingsEditor";
            Size = new global::System.Drawing.Size(206, 160);
            pnlNameIndex.ResumeLayout(false);
            pnlNameIndex.PerformLayout();
            ((global::System.ComponentModel.ISupportInitialize)txtName.Properties).EndInit();
            ((global::System.ComponentModel.ISupportInitialize)txtDescription.Properties).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        internal global::System.Windows.Forms.FlowLayoutPanel pnlDisplayMaximum;
        internal global::DevExpress.XtraEditors.LabelControl labName;
        internal global::DevExpress.XtraEditors.TextEdit txtName;
        internal global::DevExpress.XtraEditors.LabelControl labDescription;
        internal global::System.Windows.Forms.CheckBox chkReportEnabled;
        internal global::DevExpress.XtraEditors.MemoEdit txtDescription;
        internal global::Valrefen.UI.ValrefenNumericTextbox txtIndex;
        internal global::System.Windows.Forms.Panel pnlNameIndex;
    }
}
