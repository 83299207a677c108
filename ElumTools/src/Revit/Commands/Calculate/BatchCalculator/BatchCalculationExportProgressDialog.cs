/*
 * Shows a small fixed-size window that reports export progress and lets the user ask for
 * cancellation. The caller shows it, calls UpdateProgress for each item and Complete at the end,
 * and polls IsCancelled to decide whether to stop. The dialog itself never stops any work. Both
 * update methods re-run themselves on the UI thread when called from another thread.
 */
using System;
using System.Windows.Forms;
using System.Runtime.Versioning;

namespace ElumTools.Revit.Commands.Calculate.BatchCalculator
{
    [SupportedOSPlatform("windows")]
    public class BatchCalculationExportProgressDialog : Form
    {
        private Label lblStatus;
        private Label lblCurrentGroup;
        private ProgressBar progressBar;
        private Button btnCancel;
        /// <summary>
        /// Set only after the user confirms in the Cancel prompt and never reset, so once true the
        /// dialog reports cancellation for the rest of its life.
        /// </summary>
        private bool _cancelled = false;

        public BatchCalculationExportProgressDialog()
        {
            InitializeComponents();
            SetupForm();
        }

        private void InitializeComponents()
        {
            lblStatus = new Label
            {
                Location = new System.Drawing.Point(20, 20),
                Size = new System.Drawing.Size(360, 20),
                Text = "Preparing export..."
            };

            lblCurrentGroup = new Label
            {
                Location = new System.Drawing.Point(20, 50),
                Size = new System.Drawing.Size(360, 40),
                Text = ""
            };

            progressBar = new ProgressBar
            {
                Location = new System.Drawing.Point(20, 100),
                Size = new System.Drawing.Size(360, 23),
                Minimum = 0,
                Maximum = 100,
                Style = ProgressBarStyle.Continuous
            };

            btnCancel = new Button
            {
                Location = new System.Drawing.Point(150, 140),
                Size = new System.Drawing.Size(100, 30),
                Text = "Cancel",
                DialogResult = DialogResult.Cancel
            };
            btnCancel.Click += BtnCancel_Click;
        }

        private void SetupForm()
        {
            Text = "Exporting Batch Calculations";
            ClientSize = new System.Drawing.Size(400, 190);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = false;
            MinimizeBox = false;
            ControlBox = true;

            Controls.Add(lblStatus);
            Controls.Add(lblCurrentGroup);
            Controls.Add(progressBar);
            Controls.Add(btnCancel);
        }

        /// <summary>
        /// Declining the confirmation leaves the flag, button and status unchanged. Disabling the
        /// button prevents a second prompt after the user has confirmed.
        /// </summary>
        private void BtnCancel_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show("Are you sure you want to cancel the export?",
                "Cancel Export",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question) == DialogResult.Yes)
            {
                _cancelled = true;
                btnCancel.Enabled = false;
                lblStatus.Text = "Cancelling...";
            }
        }

        public bool IsCancelled => _cancelled;

        public void UpdateProgress(int current, int total, string groupName)
        {
            // A call from a worker thread is forwarded synchronously to the UI thread with the
            // same arguments, and the original call returns after that run.
            if (InvokeRequired)
            {
                Invoke(new Action<int, int, string>(UpdateProgress), current, total, groupName);
                return;
            }

            // After these updates, Application.DoEvents processes pending window messages, so the
            // new text paints and a Cancel click is handled even while the caller's loop keeps the
            // UI thread busy.
            lblStatus.Text = $"Processing {current} of {total}...";
            lblCurrentGroup.Text = $"Current: {groupName}";

            if (total > 0)
            {
                // The bar shows a rounded percentage of items done. For example, 1 of 3 gives
                // 33.33, which is stored as 33. When total is zero, the bar keeps its previous
                // value.
                progressBar.Value = (int)Math.Round((double)current / total * 100);
            }

            // Force UI update
            Application.DoEvents();
        }

        public void Complete()
        {
            if (InvokeRequired)
            {
                Invoke(new Action(Complete));
                return;
            }

            // Shows the finished state whatever the earlier progress was. Cancel is disabled, so
            // IsCancelled can no longer change after this point.
            lblStatus.Text = "Export completed successfully!";
            lblCurrentGroup.Text = "";
            progressBar.Value = 100;
            btnCancel.Enabled = false;
        }
    }
}
