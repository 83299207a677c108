/*
 * A modal Windows Forms dialog that shows one prompt, a single-line text box and OK and Cancel
 * buttons, and exposes the typed text through InputText once it closes.
 */
#nullable enable
using System.Runtime.Versioning;
using System.Windows.Forms;

namespace ElumTools;

[SupportedOSPlatform("windows")]
public class InputDialog : Form
{
    private TextBox txtInput;

    public string InputText => txtInput.Text;

    public InputDialog(string prompt, string title = "Input")
    {
        Text = title;
        FormBorderStyle = FormBorderStyle.FixedDialog;
        StartPosition = FormStartPosition.CenterParent;
        Width = 350;
        Height = 140;
        MaximizeBox = false;
        MinimizeBox = false;

        Label lblPrompt = new Label
        {
            Text = prompt,
            AutoSize = true,
            Location = new System.Drawing.Point(10, 10)
        };
        this.Controls.Add(lblPrompt);

        txtInput = new TextBox
        {
            Location = new System.Drawing.Point(10, 35),
            Width = 310
        };
        this.Controls.Add(txtInput);

        // Setting DialogResult on each button closes a dialog opened with ShowDialog and returns
        // that result; the buttons sit at x 170 and 250 below the box, which spans x 10 to 320
        // inside the 350 wide form.
        Button btnOk = new Button
        {
            Text = "OK",
            DialogResult = DialogResult.OK,
            Location = new System.Drawing.Point(170, 70)
        };
        this.Controls.Add(btnOk);

        Button btnCancel = new Button
        {
            Text = "Cancel",
            DialogResult = DialogResult.Cancel,
            Location = new System.Drawing.Point(250, 70)
        };
        this.Controls.Add(btnCancel);

        // Lets Enter trigger OK and Escape trigger Cancel.
        AcceptButton = btnOk;
        CancelButton = btnCancel;
    }
}
