/*
 * Shows a topmost, centered progress window with a headline, an optional image, one of two
 * progress bars and a status line. Both bars sit at the same spot, so each progress method shows
 * one bar and hides the other. Every setter calls Refresh so the change paints at once while the
 * caller's thread stays busy. Callers poll CancledByUser, which the optional Cancel button sets
 * before closing the form.
 */
namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public class ElumToolsProgressForm : Valrefen.UI.ValrefenForm
    {
        /// <summary>
        /// The button is hidden only after designer setup; with it hidden and ControlBox off, the
        /// user has no way to cancel.
        /// </summary>
        public ElumToolsProgressForm(bool showCancelButton)
        {
            InitializeComponent();

            this.btnCancel.Visible = showCancelButton;
        }

        public void SetMainMessage(string primaryText, string secondaryText, System.Drawing.Image image)
        {
            this.lblMain.PrimaryText = primaryText;
            this.lblMain.SecondaryText = secondaryText;
            this.lblMain.Image = image;
            this.Refresh();
        }



        public void SetProgress(int progress, string message)
        {
            this.prgProgress.Visible = true;
            this.prgMarquee.Visible = false;
            // Only the determinate bar moves; the overload without a value keeps its last
            // position.
            this.prgProgress.Position = progress;
            this.lblProgress.Text = message;
            this.Refresh();
        }
  

        public void SetProgress(string message)
        {
            this.prgProgress.Visible = true;
            this.prgMarquee.Visible = false;
            this.lblProgress.Text = message;
            this.Refresh();
        }

        public void SetProgressMarquee(string message)
        {
            this.prgProgress.Visible = false;
            this.prgMarquee.Visible = true;
            this.lblProgress.Text = message;
            this.Refresh();
        }

        private bool _CancledByUser = false;
        public bool CancledByUser
        {
            get
            {
                // Pumping queued messages lets a pending Cancel click run btnCancel_Click before
                // the flag is read, so a caller can poll this in a loop on the UI thread.
                System.Windows.Forms.Application.DoEvents();
                return _CancledByUser;
            }
            set
            {
                _CancledByUser = value;
            }
        }



        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            // The flag is set before Close so a caller polling afterwards still sees the
            // cancellation.
            this.CancledByUser = true;
            this.Close();
        }

        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                // components stays null when the designer adds no components, hence the check.
                if (disposing && components is object)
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
        private System.ComponentModel.IContainer components;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            prgProgress = new DevExpress.XtraEditors.ProgressBarControl();
            prgMarquee = new DevExpress.XtraEditors.MarqueeProgressBarControl();
            btnCancel = new System.Windows.Forms.Button();
            btnCancel.Click += new System.EventHandler(btnCancel_Click);
            lblProgress = new Valrefen.UI.ClearTypeLabel();
            lblMain = new Valrefen.UI.TaskDialogLabel();
            ((System.ComponentModel.ISupportInitialize)prgProgress.Properties).BeginInit();
            ((System.ComponentModel.ISupportInitialize)prgMarquee.Properties).BeginInit();
            SuspendLayout();
            // 
            // prgProgress
            // 
            prgProgress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            prgProgress.EditValue = 40;
            prgProgress.Location = new System.Drawing.Point(12, 66);
            prgProgress.Name = "prgProgress";
            prgProgress.Properties.LookAndFeel.SkinName = "Office 2010 Blue";
            prgProgress.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
            prgProgress.Properties.ShowTitle = true;
            prgProgress.Size = new System.Drawing.Size(360, 24);
            prgProgress.TabIndex = 2;
            // 
            // prgMarquee
            // 
            prgMarquee.EditValue = 0;
            prgMarquee.Location = new System.Drawing.Point(12, 66);
            prgMarquee.Name = "prgMarquee";
            prgMarquee.Properties.LookAndFeel.SkinName = "Office 2010 Blue";
            prgMarquee.Properties.LookAndFeel.UseDefaultLookAndFeel = false;
            prgMarquee.Properties.ProgressAnimationMode = DevExpress.Utils.Drawing.ProgressAnimationMode.PingPong;
            prgMarquee.Size = new System.Drawing.Size(360, 24);
            prgMarquee.TabIndex = 4;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            btnCancel.Location = new System.Drawing.Point(297, 120);
            btnCancel.Margin = new System.Windows.Forms.Padding(3, 12, 3, 3);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 5;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            // 
            // lblProgress
            // 
            lblProgress.AutoSize = true;
            lblProgress.BackColor = System.Drawing.Color.Transparent;
            lblProgress.Font = new System.Drawing.Font("Segoe UI", 9f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            lblProgress.Location = new System.Drawing.Point(12, 93);
            lblProgress.Name = "lblProgress";
            lblProgress.Size = new System.Drawing.Size(364, 15);
            lblProgress.TabIndex = 3;
            lblProgress.Text = "ElumTools is screwing up your project in several very specific ways...";
            // 
            // lblMain
            // 
            lblMain.AlwaysShowButton = false;
            lblMain.AutoSize = true;
            lblMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            lblMain.BackColor = System.Drawing.Color.White;
            lblMain.Icon = Valrefen.UI.TaskDialogIcon.Info;
            lblMain.Image = null;
            lblMain.Location = new System.Drawing.Point(0, 0);
            lblMain.MaximumWidth = 600;
            lblMain.Mode = Valrefen.UI.TaskDialogItem.ItemMode.Message;
            lblMain.Name = "lblMain";
            lblMain.Padding = new System.Windows.Forms.Padding(3);
            lblMain.PrimaryText = "ELumTools is upgrading the project.";
            lblMain.SecondaryText = "From version  0.0.0.0  to  1.1.1.1";
            lblMain.Size = new System.Drawing.Size(283, 60);
            lblMain.TabIndex = 1;
            lblMain.TabStop = false;
            // 
            // ElumToolsProgressForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            AutoSize = true;
            BackColor = System.Drawing.Color.White;
            ClientSize = new System.Drawing.Size(384, 155);
            ControlBox = false;
            Controls.Add(btnCancel);
            Controls.Add(lblProgress);
            Controls.Add(prgProgress);
            Controls.Add(lblMain);
            Controls.Add(prgMarquee);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            Name = "ElumToolsProgressForm";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "ElumTools";
            TopMost = true;
            ((System.ComponentModel.ISupportInitialize)prgProgress.Properties).EndInit();
            ((System.ComponentModel.ISupportInitialize)prgMarquee.Properties).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
        internal Valrefen.UI.TaskDialogLabel lblMain;
        internal DevExpress.XtraEditors.ProgressBarControl prgProgress;
        internal Valrefen.UI.ClearTypeLabel lblProgress;
        internal DevExpress.XtraEditors.MarqueeProgressBarControl prgMarquee;
        internal System.Windows.Forms.Button btnCancel;
    }
}
