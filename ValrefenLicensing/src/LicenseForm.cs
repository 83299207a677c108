/*
 * Shows one licence in a fixed modal dialog and lets the user activate it with a typed key. The
 * form keeps no licence state of its own. On opening and after each Activate click, it rereads
 * IsActive and StatusMessage from the License.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Valrefen.Licensing;

/// <summary>
/// The licence dialog: the licence's state, a key field and an Activate button that sends the key
/// to the licence server.
/// </summary>
internal class LicenseForm : Form
{
    private readonly License License;
    private readonly Label lblState = new() { Name = "lblState", Dock = DockStyle.Fill, AutoSize = false };
    private readonly TextBox txtKey = new() { Name = "txtKey", Dock = DockStyle.Fill };
    private readonly Button btnActivate = new() { Name = "btnActivate", Text = "Activate", AutoSize = true };
    private readonly Button btnClose = new() { Name = "btnClose", Text = "Close", AutoSize = true, DialogResult = DialogResult.Cancel };

    public LicenseForm(License license)
    {
        License = license;
        Text = "License";
        ClientSize = new Size(420, 170);
        FormBorderStyle = FormBorderStyle.FixedDialog;
        StartPosition = FormStartPosition.CenterScreen;
        MinimizeBox = MaximizeBox = false;
        // Escape presses Close, and its Cancel result ends the modal ShowDialog call.
        CancelButton = btnClose;

        // The state label spans the top row, which takes all spare height; the key box's percent
        // column stretches between the caption and the buttons.
        var layout = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 3, RowCount = 2, Padding = new Padding(8) };
        layout.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
        layout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
        layout.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
        layout.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
        layout.RowStyles.Add(new RowStyle(SizeType.AutoSize));
        layout.Controls.Add(lblState, 0, 0);
        layout.SetColumnSpan(lblState, 3);
        layout.Controls.Add(new Label { Text = "Key:", AutoSize = true, Anchor = AnchorStyles.Left }, 0, 1);
        layout.Controls.Add(txtKey, 1, 1);
        var buttons = new FlowLayoutPanel { AutoSize = true };
        buttons.Controls.AddRange(new Control[] { btnActivate, btnClose });
        layout.Controls.Add(buttons, 2, 1);
        Controls.Add(layout);

        btnActivate.Click += (sender, e) =>
        {
            // This blocks the UI thread until the server answers or the ten-second client timeout
            // fails. An empty box sends an empty key, and the key is saved only when the server
            // says yes.
            License.Activate(txtKey.Text.Trim());
            RefreshState();
        };
        RefreshState();
    }

    private void RefreshState()
    {
        // Before any request StatusMessage is null and prints as an empty second line; for version
        // 2.0 the first line reads "HeliosBatchCalc 2.0: not active".
        lblState.Text = $"{License.ProductNameFullVersion}: {(License.IsActive ? "active" : "not active")}{Environment.NewLine}{License.StatusMessage}";
    }
}
