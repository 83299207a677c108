/*
 * A dialog that shows the text returned by the task manager's UpdateStatus in a scrollable,
 * fixed-width, non-wrapping text box. The text is filled once, when the form loads. OK and Cancel
 * only close the form with the matching DialogResult.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace Valrefen.Revit
{
    [DesignerGenerated]
    [SupportedOSPlatform("windows")]
    public class CalculationStatusForm : Form
    {
        /// <summary>
        /// Assigned after InitializeComponent and read only in the Load handler, so it must be
        /// non-null by the time the form is shown.
        /// </summary>
        private CalculationTaskManager Content;
        private IContainer components;
        public CalculationStatusForm(CalculationTaskManager content)
        {
            InitializeComponent();
            Content = content;
        }
        private void DialogSettings_Load(object sender, EventArgs e)
        {
            // Runs on the Load event wired in InitializeComponent, so the status is read once when
            // the form first loads. Later changes are not reflected.
            this.txtCalcStatus.Text = Content.UpdateStatus();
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
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            EscButton = new Button();
            OkButton = new Button();
            txtCalcStatus = new TextBox();
            SuspendLayout();

            EscButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            EscButton.DialogResult = DialogResult.Cancel;
            EscButton.Location = new Point(313, 452);
            EscButton.Name = "EscButton";
            EscButton.Size = new Size(75, 23);
            EscButton.TabIndex = 1;
            EscButton.Text = "Cancel";
            EscButton.UseVisualStyleBackColor = true;
            OkButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            OkButton.DialogResult = DialogResult.OK;
            OkButton.Location = new Point(232, 452);
            OkButton.Name = "OkButton";
            OkButton.Size = new Size(75, 23);
            OkButton.TabIndex = 2;
            OkButton.Text = "Ok";
            OkButton.UseVisualStyleBackColor = true;
            txtCalcStatus.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            txtCalcStatus.Font = new Font("Consolas", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            txtCalcStatus.Location = new Point(12, 12);
            txtCalcStatus.Multiline = true;
            txtCalcStatus.Name = "txtCalcStatus";
            txtCalcStatus.ScrollBars = ScrollBars.Both;
            txtCalcStatus.Size = new Size(376, 434);
            txtCalcStatus.TabIndex = 3;
            txtCalcStatus.WordWrap = false;
            AcceptButton = OkButton;
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = EscButton;
            ClientSize = new Size(400, 487);
            Controls.Add(txtCalcStatus);
            Controls.Add(OkButton);
            Controls.Add(EscButton);
            MinimizeBox = false;
            Name = "CalculationStatusForm";
            Text = "Calculation Status";
            Load += DialogSettings_Load;
            ResumeLayout(false);
            PerformLayout();
        }
        internal Button EscButton;
        internal Button OkButton;
        internal TextBox txtCalcStatus;
    }
}
