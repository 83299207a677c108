/*
 * Collects PDF export choices for a Revit document into an ElumToolsPDFExportOptions object. The
 * constructor seeds defaults (600 DPI, the default paper format, landscape, the Documents folder,
 * the document title as file name, open after export). It lists the document's graphical views and
 * sheets sorted by name, with the active view pre-checked, and copies the defaults into the
 * controls. On OK the checked views and the control values are written to PDFOptions. If no view,
 * folder or file name is given, a message is shown and the form stays open.
 */
using Autodesk.Revit.DB;
using System.Drawing;
using System.Windows.Forms;
using Valrefen.UI;
using View = Autodesk.Revit.DB.View;

namespace Valrefen.Revit;

/// <summary>
/// Asks which views and sheets to print to PDF, where, and on what paper; PDFOptions holds the
/// answer when the form closes with OK.
/// </summary>
[global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
public class PDFExportOptionsForm : ValrefenForm
{
    internal System.Windows.Forms.CheckedListBox chkListViews;
    internal System.Windows.Forms.Label Label1;
    internal System.Windows.Forms.Label Label2;
    internal System.Windows.Forms.Label Label3;
    internal System.Windows.Forms.Label Label4;
    internal System.Windows.Forms.TextBox txtFolder;
    internal System.Windows.Forms.TextBox txtFileName;
    internal System.Windows.Forms.Button btnBrowse;
    internal System.Windows.Forms.ComboBox cbxPaperFormat;
    internal System.Windows.Forms.ComboBox cbxOrientation;
    internal System.Windows.Forms.CheckBox chkCombine;
    internal System.Windows.Forms.CheckBox chkOpenFile;
    internal System.Windows.Forms.Button btnOk;
    internal System.Windows.Forms.Button btnCancel;

    readonly List<View> Views;

    public ElumToolsPDFExportOptions PDFOptions { get; }

    public PDFExportOptionsForm(Document doc)
    {
        InitializeComponent();
        Text = ControlExtensions.LocalizeOrDefault("PDF Export");
        PDFOptions = new ElumToolsPDFExportOptions(PDFExportQualityType.DPI600, DefaultPDFExportSettings.PaperFormat, true)
        {
            FilePath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
            FileName = Path.GetFileNameWithoutExtension(doc.Title),
            PaperOrientation = PageOrientationType.Landscape,
            OpenFile = true,
        };
        // Views keeps the same order as the list rows, so a checked index in BtnOk_Click maps
        // straight back to its View.
        Views = doc.GetAllDocumentViews().Where(v => v.IsGraphical() || v is ViewSheet).OrderBy(v => v.Name).ToList();
        // The second argument is the initial check state, so only the row whose Id equals the
        // active view's starts checked.
        foreach (var view in Views) chkListViews.Items.Add(view.Name, view.Id == doc.ActiveView?.Id);
        txtFolder.Text = PDFOptions.FilePath;
        txtFileName.Text = PDFOptions.FileName;
        // The combo boxes list raw enum values, so SelectedItem is a boxed enum that BtnOk_Click
        // can cast straight back.
        cbxPaperFormat.DataSource = Enum.GetValues(typeof(ExportPaperFormat));
        cbxPaperFormat.SelectedItem = PDFOptions.PaperFormat;
        cbxOrientation.DataSource = Enum.GetValues(typeof(PageOrientationType));
        cbxOrientation.SelectedItem = PDFOptions.PaperOrientation;
        chkCombine.Checked = PDFOptions.Combine;
        chkOpenFile.Checked = PDFOptions.OpenFile;
        btnBrowse.Click += BtnBrowse_Click;
        btnOk.Click += BtnOk_Click;
    }

    void BtnBrowse_Click(object sender, EventArgs e)
    {
        // The browser opens at whatever folder is typed in the box, and the box changes only when
        // the user confirms.
        using var dialog = new FolderBrowserDialog { SelectedPath = txtFolder.Text };
        if (dialog.ShowDialog(this) == DialogResult.OK) txtFolder.Text = dialog.SelectedPath;
    }

    void BtnOk_Click(object sender, EventArgs e)
    {
        // Views is assigned before validation. If validation then fails, PDFOptions already holds
        // the new view list while the other fields keep their earlier values.
        PDFOptions.Views = chkListViews.CheckedIndices.Cast<int>().Select(i => Views[i]).ToList();
        // Whitespace-only folder or file names count as empty and block the export.
        if (PDFOptions.Views.Count == 0 || string.IsNullOrWhiteSpace(txtFileName.Text) || string.IsNullOrWhiteSpace(txtFolder.Text))
        {
            MessageBox.Show(this, ControlExtensions.LocalizeOrDefault("Pick at least one view, a folder and a file name."), Text);
            return;
        }
        PDFOptions.FilePath = txtFolder.Text;
        PDFOptions.FileName = txtFileName.Text;
        PDFOptions.PaperFormat = (ExportPaperFormat)cbxPaperFormat.SelectedItem;
        PDFOptions.PaperOrientation = (PageOrientationType)cbxOrientation.SelectedItem;
        PDFOptions.Combine = chkCombine.Checked;
        PDFOptions.OpenFile = chkOpenFile.Checked;
        DialogResult = DialogResult.OK;
        Close();
    }

    private void InitializeComponent()
    {
        chkListViews = new System.Windows.Forms.CheckedListBox();
        Label1 = new System.Windows.Forms.Label();
        Label2 = new System.Windows.Forms.Label();
        Label3 = new System.Windows.Forms.Label();
        Label4 = new System.Windows.Forms.Label();
        txtFolder = new System.Windows.Forms.TextBox();
        txtFileName = new System.Windows.Forms.TextBox();
        btnBrowse = new System.Windows.Forms.Button();
        cbxPaperFormat = new System.Windows.Forms.ComboBox();
        cbxOrientation = new System.Windows.Forms.ComboBox();
        chkCombine = new System.Windows.Forms.CheckBox();
        chkOpenFile = new System.Windows.Forms.CheckBox();
        btnOk = new System.Windows.Forms.Button();
        btnCancel = new System.Windows.Forms.Button();
        SuspendLayout();
        // 
        // chkListViews
        // 
        chkListViews.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
        chkListViews.CheckOnClick = true;
        chkListViews.FormattingEnabled = true;
        chkListViews.Location = new System.Drawing.Point(12, 12);
        chkListViews.Name = "chkListViews";
        chkListViews.Size = new System.Drawing.Size(400, 184);
        chkListViews.TabIndex = 0;
        // 
        // Label1
        // 
        Label1.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        Label1.AutoSize = true;
        Label1.Location = new System.Drawing.Point(12, 211);
        Label1.Name = "Label1";
        Label1.Text = "Folder";
        // 
        // txtFolder
        // 
        txtFolder.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
        txtFolder.Location = new System.Drawing.Point(96, 208);
        txtFolder.Name = "txtFolder";
        txtFolder.Size = new System.Drawing.Size(282, 20);
        txtFolder.TabIndex = 1;
        // 
        // btnBrowse
        // 
        btnBrowse.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        btnBrowse.Location = new System.Drawing.Point(384, 206);
        btnBrowse.Name = "btnBrowse";
        btnBrowse.Size = new System.Drawing.Size(28, 23);
        btnBrowse.TabIndex = 2;
        btnBrowse.Text = "...";
        // 
        // Label2
        // 
        Label2.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        Label2.AutoSize = true;
        Label2.Location = new System.Drawing.Point(12, 238);
        Label2.Name = "Label2";
        Label2.Text = "File name";
        // 
        // txtFileName
        // 
        txtFileName.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
        txtFileName.Location = new System.Drawing.Point(96, 235);
        txtFileName.Name = "txtFileName";
        txtFileName.Size = new System.Drawing.Size(316, 20);
        txtFileName.TabIndex = 3;
        // 
        // Label3
        // 
        Label3.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        Label3.AutoSize = true;
        Label3.Location = new System.Drawing.Point(12, 265);
        Label3.Name = "Label3";
        Label3.Text = "Paper";
        // 
        // cbxPaperFormat
        // 
        cbxPaperFormat.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        cbxPaperFormat.DropDownStyle = ComboBoxStyle.DropDownList;
        cbxPaperFormat.Location = new System.Drawing.Point(96, 262);
        cbxPaperFormat.Name = "cbxPaperFormat";
        cbxPaperFormat.Size = new System.Drawing.Size(120, 21);
        cbxPaperFormat.TabIndex = 4;
        // 
        // Label4
        // 
        Label4.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        Label4.AutoSize = true;
        Label4.Location = new System.Drawing.Point(224, 265);
        Label4.Name = "Label4";
        Label4.Text = "Orientation";
        // 
        // cbxOrientation
        // 
        cbxOrientation.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        cbxOrientation.DropDownStyle = ComboBoxStyle.DropDownList;
        cbxOrientation.Location = new System.Drawing.Point(292, 262);
        cbxOrientation.Name = "cbxOrientation";
        cbxOrientation.Size = new System.Drawing.Size(120, 21);
        cbxOrientation.TabIndex = 5;
        // 
        // chkCombine
        // 
        chkCombine.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        chkCombine.AutoSize = true;
        chkCombine.Location = new System.Drawing.Point(96, 291);
        chkCombine.Name = "chkCombine";
        chkCombine.TabIndex = 6;
        chkCombine.Text = "Combine into one file";
        // 
        // chkOpenFile
        // 
        chkOpenFile.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
        chkOpenFile.AutoSize = true;
        chkOpenFile.Location = new System.Drawing.Point(252, 291);
        chkOpenFile.Name = "chkOpenFile";
        chkOpenFile.TabIndex = 7;
        chkOpenFile.Text = "Open after export";
        // 
        // btnOk
        // 
        btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        btnOk.Location = new System.Drawing.Point(256, 318);
        btnOk.Name = "btnOk";
        btnOk.Size = new System.Drawing.Size(75, 23);
        btnOk.TabIndex = 8;
        btnOk.Text = "OK";
        // 
        // btnCancel
        // 
        btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        btnCancel.DialogResult = DialogResult.Cancel;
        btnCancel.Location = new System.Drawing.Point(337, 318);
        btnCancel.Name = "btnCancel";
        btnCancel.Size = new System.Drawing.Size(75, 23);
        btnCancel.TabIndex = 9;
        btnCancel.Text = "Cancel";
        // 
        // PDFExportOptionsForm
        // 
        AcceptButton = btnOk;
        AutoScaleDimensions = new SizeF(6f, 13f);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = btnCancel;
        ClientSize = new System.Drawing.Size(424, 353);
        Controls.AddRange(new System.Windows.Forms.Control[] { chkListViews, Label1, txtFolder, btnBrowse, Label2, txtFileName, Label3, cbxPaperFormat, Label4, cbxOrientation, chkCombine, chkOpenFile, btnOk, btnCancel });
        MinimizeBox = false;
        MaximizeBox = false;
        Name = "PDFExportOptionsForm";
        ShowInTaskbar = false;
        StartPosition = FormStartPosition.CenterParent;
        ResumeLayout(false);
        PerformLayout();
    }
}
