/*
 * Shows a checked list of map names and writes the user's picks back onto the map objects. The
 * constructor puts category maps first, then material maps, into one list whose order matches the
 * list box rows, so row i always refers to Maps[i]. In import mode the ItemCheck handler unchecks
 * the other rows so at most one stays checked. OK copies each row's checked state to Export or
 * Import and closes, while Cancel writes nothing to the maps.
 */
using System.Drawing;
using System.Windows.Forms;
using Valrefen.UI;

namespace Valrefen.Revit;

/// <summary>
/// Picks the material and category maps to export (any number) or the one to import; on OK the
/// picked maps have their Export or Import flag set, the others cleared.
/// </summary>
[global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
public class MaterialMapSelectionForm : ValrefenForm
{
    public enum FormMode
    {
        Export,
        Import
    }

    internal System.Windows.Forms.CheckedListBox chkListMaps;
    internal System.Windows.Forms.Label Label1;
    internal System.Windows.Forms.Button btnOk;
    internal System.Windows.Forms.Button btnCancel;

    readonly List<IMaterialMap> Maps;
    readonly FormMode Mode;

    public MaterialMapSelectionForm(IEnumerable<MaterialMap> materialMaps, IEnumerable<CategoryMaterialMap> categoryMaps, FormMode mode)
    {
        InitializeComponent();
        Mode = mode;
        Maps = categoryMaps.Cast<IMaterialMap>().Concat(materialMaps).ToList();
        Text = ControlExtensions.LocalizeOrDefault(mode == FormMode.Export ? "Export Material Maps" : "Import Material Map");
        Label1.Text = ControlExtensions.LocalizeOrDefault(mode == FormMode.Export ? "Maps to export" : "Map to import");
        foreach (var map in Maps) chkListMaps.Items.Add(map.Name);
        chkListMaps.ItemCheck += ChkListMaps_ItemCheck;
        btnOk.Click += BtnOk_Click;
    }

    /// <summary>
    /// An import takes one map, so checking one clears the others.
    /// </summary>
    void ChkListMaps_ItemCheck(object sender, ItemCheckEventArgs e)
    {
        if (Mode != FormMode.Import || e.NewValue != CheckState.Checked) return;
        // ItemCheck fires before the check state changes, so CheckedIndices still lists the old
        // rows; the indices are copied with ToList because unchecking alters that collection while
        // it is being read.
        foreach (int index in chkListMaps.CheckedIndices.Cast<int>().Where(i => i != e.Index).ToList()) chkListMaps.SetItemChecked(index, false);
    }

    void BtnOk_Click(object sender, EventArgs e)
    {
        for (int i = 0; i < Maps.Count; i++)
        {
            var picked = chkListMaps.GetItemChecked(i);
            if (Mode == FormMode.Export) Maps[i].Export = picked;
            else Maps[i].Import = picked;
        }
        DialogResult = DialogResult.OK;
        Close();
    }

    private void InitializeComponent()
    {
        chkListMaps = new System.Windows.Forms.CheckedListBox();
        Label1 = new System.Windows.Forms.Label();
        btnOk = new System.Windows.Forms.Button();
        btnCancel = new System.Windows.Forms.Button();
        SuspendLayout();
        // 
        // Label1
        // 
        Label1.AutoSize = true;
        Label1.Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
        Label1.Location = new System.Drawing.Point(12, 9);
        Label1.Name = "Label1";
        Label1.Size = new System.Drawing.Size(80, 13);
        Label1.TabIndex = 0;
        // 
        // chkListMaps
        // 
        chkListMaps.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
        chkListMaps.CheckOnClick = true;
        chkListMaps.FormattingEnabled = true;
        chkListMaps.Location = new System.Drawing.Point(12, 28);
        chkListMaps.Name = "chkListMaps";
        chkListMaps.Size = new System.Drawing.Size(300, 154);
        chkListMaps.TabIndex = 1;
        // 
        // btnOk
        // 
        btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        btnOk.Location = new System.Drawing.Point(156, 192);
        btnOk.Name = "btnOk";
        btnOk.Size = new System.Drawing.Size(75, 23);
        btnOk.TabIndex = 2;
        btnOk.Text = "OK";
        btnOk.UseVisualStyleBackColor = true;
        // 
        // btnCancel
        // 
        btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
        btnCancel.DialogResult = DialogResult.Cancel;
        btnCancel.Location = new System.Drawing.Point(237, 192);
        btnCancel.Name = "btnCancel";
        btnCancel.Size = new System.Drawing.Size(75, 23);
        btnCancel.TabIndex = 3;
        btnCancel.Text = "Cancel";
        btnCancel.UseVisualStyleBackColor = true;
        // 
        // MaterialMapSelectionForm
        // 
        AcceptButton = btnOk;
        AutoScaleDimensions = new SizeF(6f, 13f);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = btnCancel;
        ClientSize = new System.Drawing.Size(324, 227);
        Controls.Add(btnCancel);
        Controls.Add(btnOk);
        Controls.Add(chkListMaps);
        Controls.Add(Label1);
        FormBorderStyle = FormBorderStyle.SizableToolWindow;
        MinimizeBox = false;
        MaximizeBox = false;
        Name = "MaterialMapSelectionForm";
        ShowInTaskbar = false;
        StartPosition = FormStartPosition.CenterParent;
        ResumeLayout(false);
        PerformLayout();
    }
}
