using System.ComponentModel;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Graphics.OpenGL;
using Valrefen.Revit;
using Valrefen.UI.OpenGL;
using Xunit;
using Form = System.Windows.Forms.Form;

namespace ElumTools.Tests;

/// <summary>
/// The luminaire, material and test-tab jobs, each run from behind the licence check.
/// </summary>
[Collection("Revit")]
public class ProjectJobsTests
{
    readonly RevitSession revit;

    public ProjectJobsTests(RevitSession revit)
    {
        this.revit = revit;
    }

    /// <summary>Runs the command, closing each form it shows, and returns the forms with their texts.</summary>
    List<(Form Form, string Text)> Closing(ElumToolsCommand command, Result expected, params string[] picks)
    {
        var shown = new List<(Form, string)>();
        if (picks.Length > 0) UIHost.Picks.Enqueue(picks);
        RevitSession.Answering(form =>
        {
            shown.Add((form, form.Text + ": " + string.Join(" | ", Texts(form))));
            form.Close();
        }, () => Assert.Equal(expected, revit.RunBehindLicence(command)));
        UIHost.Picks.Clear();
        return shown;
    }

    static IEnumerable<string> Texts(Control control) =>
        control.Controls.Cast<Control>().SelectMany(c => Texts(c).Prepend(c is DataGridView grid ? "rows=" + grid.Rows.Count : c.Text));

    /// <summary>The number of rows of each grid form shown.</summary>
    static IEnumerable<int> Rows(IEnumerable<(Form Form, string Text)> shown) =>
        shown.Where(s => s.Form is Valrefen.UI.GridForm).Select(s => int.Parse(System.Text.RegularExpressions.Regex.Match(s.Text, "rows=([0-9]+)").Groups[1].Value));

    [Fact]
    public void LuminaireManagerShowsTheInstancesAndStoresLampLumensTypedForTheFamilyType()
    {
        var doc = revit.Open();
        string sizes = null;
        var timer = new System.Windows.Forms.Timer { Interval = 500 };
        Exception painting = null;
        string clipped = null;
        RevitSession.Answering(form =>
        {
            if (form is not LuminaireManagerForm manager) { form.Close(); return; }
            Control Find(string name) => manager.Controls.Find(name, true).Single();
            var tabs = (TabControl)Find("tabView");
            // The user looks at the instances, grouped by type and identical instances, then goes back to the types.
            tabs.SelectedTab = (TabPage)Find("tabFamilyInstances");
            var grid = Find("grdLuminaires").Controls.OfType<DataGridView>().Single();
            try { using var bitmap = new System.Drawing.Bitmap(grid.Width, grid.Height); grid.DrawToBitmap(bitmap, grid.ClientRectangle); }
            catch (Exception e) { painting = e; }
            tabs.SelectedTab = (TabPage)Find("tabFamilyTypes");
            // On the type's row the user types new lamp lumens, tabs out, and presses OK once the viewer has taken them.
            var lumens = Find("txtCustomLampLumens").Controls.OfType<TextBox>().Single();
            lumens.Select();
            lumens.Text = "1750";
            // On Light Source > Size the user reads the file's 2 x 4 ft luminous area and types a custom length in feet.
            ((TabControl)Find("tabLuminaireDefinition")).SelectedTab = (TabPage)Find("tabLightSource");
            string Shown(string box) => Find(box).Controls.OfType<TextBox>().Single().Text;
            sizes = Shown("txtOriginalLuminousLength") + " x " + Shown("txtOriginalLuminousWidth");
            var length = Find("txtCustomLuminousLength").Controls.OfType<TextBox>().Single();
            length.Select();
            length.Text = "4.5";
            Find("btnOk").Select();
            // On Light Source > Luminous Area & Color the user ticks the colour factor's override, inside each of its parents, and types 0.85.
            ((TabControl)Find("tabSourceInfo")).SelectedTab = (TabPage)Find("tabSourceLuminousArea");
            var box = (CheckBox)Find("chkColorFactorOverride");
            for (var parent = box.Parent; parent != null; parent = parent.Parent)
                clipped ??= parent.RectangleToScreen(parent.ClientRectangle).Contains(box.RectangleToScreen(box.ClientRectangle)) ? null : parent.Name;
            box.Select();
            box.Checked = true;
            var factor = Find("txtColorFactor").Controls.OfType<TextBox>().Single();
            if (!factor.ReadOnly) factor.Text = "0.85"; // a read-only box takes no typing
            Find("btnOk").Select();
            timer.Tick += (s, e) => { timer.Stop(); ((Button)Find("btnOk")).PerformClick(); };
            timer.Start();
        }, () => Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new LuminaireManagerCommand())));
        Assert.Equal("4.00 x 2.00", sizes);
        Assert.Equal(4.5, doc.GetElement(new ElementId(1202L)).SharedParameter(SharedParameter.LengthofLuminousArea).AsDouble(), 6);

        Assert.Null(painting);
        Assert.Equal(1750, doc.GetElement(new ElementId(1202L)).SharedParameter(SharedParameter.LuminaireLampLumens).AsDouble());
        Assert.Null(clipped);
        Assert.Equal(0.85, doc.GetElement(new ElementId(1202L)).SharedParameter(SharedParameter.LuminaireColorOutputFactor).AsDouble(), 6);
        // The type's photometry, which the calculation's export takes, carries the typed lumens and length.
        var source = new LuminaireFamilySymbol(doc.GetElement(new ElementId(1202L))).SourceDefinition;
        Assert.Equal(1750, source.LampLumens, 6);
        Assert.Equal(4.5, source.LuminousShapeSize.X, 6);
        // So does the light source that an instance of the type hands to the calculation's export.
        Assert.Equal(1750, new LuminaireFamilyInstance(doc.GetElement(new ElementId(3101L))).LuminaireDefinition.Sources.Single().Definition.LampLumens, 6);
    }

    /// <summary>The user clicks the type's name cell in the Luminaire Manager's type grid, then the cell's button at the given place from the left.</summary>
    static void ClickType(Form manager, string type, int button = -1)
    {
        var grid = manager.Controls.Find("grdLuminaires", true).Single().Controls.OfType<DataGridView>().Single();
        var name = grid.Columns["columnSymbol"].Index;
        var row = grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[name].FormattedValue == type).Index;
        grid.Select();
        Application.DoEvents(); // as between two actions of a user: the box left validates and takes its value
        grid.CurrentCell = grid[name, row];
        typeof(DataGridView).GetMethod("OnCellClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)!.Invoke(grid, [new DataGridViewCellEventArgs(name, row)]);
        if (button >= 0) RevitSession.Descendants(grid).OfType<Button>().OrderBy(b => b.Left).ElementAt(button).PerformClick();
    }

    [Fact]
    public void LuminaireManagerDeletesATypeAndLeavesTheTypeTakingItsRowAsItWas()
    {
        var doc = revit.Open();
        // The user clicks a type's approval box.
        static void Approve(Form manager, string type)
        {
            var grid = manager.Controls.Find("grdLuminaires", true).Single().Controls.OfType<DataGridView>().Single();
            Click(grid, "columnLightSourceIsValid", grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells["columnSymbol"].FormattedValue == type).Index);
        }
        // The user approves the 2x4, deletes the 2x2 Panel and cancels: the command's transaction group rolls the approval and the
        // delete back, and the model, saved and opened again, holds the type and its instance.
        RevitSession.Answering(form =>
        {
            if (form is not LuminaireManagerForm manager) { form.Close(); return; }
            Approve(manager, "2x4 4000 lm");
            ClickType(manager, "2x2 Panel", 2);
            ((Button)manager.Controls.Find("btnCancel", true).Single()).PerformClick();
        }, () => Assert.Equal(Result.Cancelled, revit.RunBehindLicence(new LuminaireManagerCommand())));
        doc.SaveAs(Path.GetFullPath("delete-cancelled.model.json"), new SaveAsOptions { OverwriteExistingFile = true });
        doc.Close(false);
        doc = revit.UIApp.Application.OpenDocumentFile("delete-cancelled.model.json");
        revit.UIApp.ActiveUIDocument = new UIDocument(doc) { App = revit.UIApp };
        Assert.Equal("2x2 Panel", ((FamilyInstance)doc.GetElement(new ElementId(3103L))).Symbol.Name);
        RevitSession.Answering(form =>
        {
            if (form is not LuminaireManagerForm manager) { form.Close(); return; }
            // The user types 3200 lm on the 2x4, then clicks the 2x2 Panel above it and its Delete button: the 2x4 takes its row.
            ClickType(manager, "2x4 4000 lm");
            var lumens = manager.Controls.Find("txtCustomLampLumens", true).Single().Controls.OfType<TextBox>().Single();
            lumens.Select();
            lumens.Text = "3200";
            ClickType(manager, "2x2 Panel", 2);
            // Then approves the 2x4, which the save below keeps.
            Approve(manager, "2x4 4000 lm");
            ((Button)manager.Controls.Find("btnOk", true).Single()).PerformClick();
        }, () => Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new LuminaireManagerCommand())));
        doc.SaveAs(Path.GetFullPath("approved.model.json"), new SaveAsOptions { OverwriteExistingFile = true });
        doc.Close(false);
        doc = revit.UIApp.Application.OpenDocumentFile("approved.model.json");
        Assert.True(new LuminaireFamilySymbol(doc.GetElement(new ElementId(1202L))).UserApproved);
        Assert.Null(doc.GetElement(new ElementId(1203L)));
        Assert.Equal("2x4 4000 lm", doc.GetElement(new ElementId(1202L)).Name);
        Assert.Equal(3200, doc.GetElement(new ElementId(1202L)).SharedParameter(SharedParameter.LuminaireLampLumens).AsDouble());
    }

    [Fact]
    public void LuminaireManagerKeepsTheNameOfARenamedTypeAndDuplicatesTheTypeClickedAfterTheRowsResort()
    {
        var doc = revit.Open();
        var names = new Queue<string>(["1x4 Linear", "1x4 Slim", "Panel Copy"]);
        RevitSession.Answering(form =>
        {
            if (form is Valrefen.UI.NameOrRenameForm rename)
            {
                rename.Controls.OfType<TextBox>().Single().Text = names.Dequeue();
                ((Button)rename.AcceptButton).PerformClick();
                return;
            }
            if (form is not LuminaireManagerForm manager) { form.Close(); return; }
            // The user types 2222 lm on the 2x2 Panel and renames the 2x4 "1x4 Linear" with its Rename button, which sorts it above the panel,
            // then "1x4 Slim", which keeps its row and shows in its open name editor; then clicks the panel's row, its Duplicate button, and OK.
            ClickType(manager, "2x2 Panel");
            var lumens = manager.Controls.Find("txtCustomLampLumens", true).Single().Controls.OfType<TextBox>().Single();
            lumens.Select();
            lumens.Text = "2222";
            ClickType(manager, "2x4 4000 lm", 1);
            ClickType(manager, "1x4 Linear", 1);
            var grid = manager.Controls.Find("grdLuminaires", true).Single().Controls.OfType<DataGridView>().Single();
            Assert.Equal("1x4 Slim", RevitSession.Descendants(grid).OfType<TextBox>().Single().Text);
            Click(grid, "columnSymbol", grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells["columnSymbol"].FormattedValue == "2x2 Panel").Index);
            RevitSession.Descendants(grid).OfType<Button>().OrderBy(b => b.Left).First().PerformClick();
            ((Button)manager.Controls.Find("btnOk", true).Single()).PerformClick();
        }, () => Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new LuminaireManagerCommand())));
        Assert.Equal("1x4 Slim", doc.GetElement(new ElementId(1202L)).Name);
        Assert.Equal("2x2 Panel", doc.GetElement(new ElementId(1203L)).Name);
        var copy = new FilteredElementCollector(doc).OfClass(typeof(FamilySymbol)).Single(e => e.Name == "Panel Copy");
        Assert.Equal(2222, copy.SharedParameter(SharedParameter.LuminaireLampLumens).AsDouble());
    }

    [Fact]
    public void MaterialMapStoresAChangedReflectanceAndBlocksTheCalculationSetThatDependsOnIt()
    {
        var doc = revit.Open();
        RevitSession.Answering(form => form.Close(), () => doc.ElumToolsValidateDocument());
        var paint = doc.GetElement(new ElementId(1101L));
        doc.InvokeTransaction(() =>
        {
            var dependencies = new CalculationDependencyInfo { OriginatingElementIds = { paint.UniqueId } };
            DataStorage.Create(doc).CalculationInfo = new CalculationInfo { Id = "calc-1", Name = "Office", Mode = CalculationMode.Default, DependencyInfo = dependencies };
            doc.ProjectInformation.CalculationSets = new List<RoomGroup> { new RoomGroup { Name = "Offices", ActiveCalculationId = "calc-1" } };
        }, "Add calculation");

        List<string> categories = null;
        RevitSession.Answering(form =>
        {
            if (form is not MaterialMapForm map) { form.Close(); return; }
            map.MaterialMaps[0].Map.Values.Single(m => m.MaterialName == paint.Name).Reflectance = 0.3;
            // The user looks at the categories By Category, then goes back to the materials and presses OK.
            ((RadioButton)map.Controls.Find("optCategoryOverride", true).Single()).PerformClick();
            var grid = map.Controls.Find("grdMaterialMap", true).Single().Controls.OfType<DataGridView>().Single();
            categories = grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["MaterialNameColumn"].FormattedValue + " " + r.Cells["ReflectanceColumn"].FormattedValue).ToList();
            ((RadioButton)map.Controls.Find("optProjectMaterials", true).Single()).PerformClick();
            ((Button)map.Controls.Find("btnOk", true).Single()).PerformClick();
        }, () => Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new MaterialMapCommand(), TaskDialogResult.CommandLink1)));

        Assert.Equal(0.3, MaterialMap.Load(doc).Map[paint.Name].Reflectance, 6);
        Assert.Contains("Walls 0.50", categories);
        Assert.Contains("Floors 0.20", categories);
        Assert.Equal("", Assert.Single(doc.ProjectInformation.CalculationSets).ActiveCalculationId);
    }

    /// <summary>Hands the control a window message as the message loop does: a key goes through its pre-processing (the dialog keys) first, then to the window procedure.</summary>
    static void Send(Control control, int message, int wParam, int lParam = 0)
    {
        var m = Message.Create(control.Handle, message, (IntPtr)wParam, (IntPtr)lParam);
        if (control.PreProcessControlMessage(ref m) != PreProcessControlState.MessageProcessed)
            typeof(Control).GetMethod("WndProc", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)!.Invoke(control, [m]);
    }

    /// <summary>The user clicks the middle of the grid's cell.</summary>
    internal static void Click(DataGridView grid, string column, int row, int clicks = 1) => Click(grid, grid.GetCellDisplayRectangle(grid.Columns[column].Index, row, false), clicks);

    /// <summary>The user clicks (or double clicks) the middle of the control, or of the area of it given.</summary>
    internal static void Click(Control control, System.Drawing.Rectangle? area = null, int clicks = 1)
    {
        var r = area ?? control.ClientRectangle;
        var at = (r.Top + r.Height / 2) << 16 | (r.Left + r.Width / 2);
        for (var click = 1; click <= clicks; click++)
        {
            Send(control, click == 1 ? 0x201 : 0x203, 1, at); // WM_LBUTTONDOWN, then WM_LBUTTONDBLCLK
            Send(control, 0x202, 0, at); // WM_LBUTTONUP
        }
    }

    /// <summary>The user types the text, then presses the key, into the box that has the keyboard (the innermost focused control).</summary>
    internal static void Type(Form form, string text, Keys key)
    {
        foreach (var c in text) Send(RevitSession.Descendants(form).Last(x => x.Focused), 0x102, c); // WM_CHAR
        Send(RevitSession.Descendants(form).Last(x => x.Focused), 0x100, (int)key); // WM_KEYDOWN
    }

    /// <summary>The user presses Space: its key-down, character and key-up each go to the control that has the keyboard at that moment.</summary>
    internal static void Space(Form form)
    {
        foreach (var (message, wParam) in new[] { (0x100, (int)Keys.Space), (0x102, (int)' '), (0x101, (int)Keys.Space) }) // WM_KEYDOWN, WM_CHAR, WM_KEYUP
            Send(RevitSession.Descendants(form).Last(x => x.Focused), message, wParam);
    }

    [Fact]
    public void MaterialMapReflectanceEditorKeepsTheOldValueOnEscapeAndTakesTheTypedOneOnEnter()
    {
        var doc = revit.Open();
        string carpet = doc.GetElement(new ElementId(1102L)).Name, paint = doc.GetElement(new ElementId(1101L)).Name, tile = doc.GetElement(new ElementId(1103L)).Name;
        string[] below = [];
        string last = null;
        DialogResult? escaped = null;
        double? kept = null;
        RevitSession.Answering(form =>
        {
            if (form is not MaterialMapForm map) { form.Close(); return; }
            var grid = map.Controls.Find("grdMaterialMap", true).Single().Controls.OfType<DataGridView>().Single();
            int Row(string material) => grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells["MaterialNameColumn"].FormattedValue == material).Index;
            // The user clicks the wall paint's reflectance, then the carpet's above it, types 0.55 and presses Escape; then types letters into the paint's
            // reflectance colour and presses Enter; then clicks the carpet's reflectance again, types 0.55, presses Enter and OK.
            Click(grid, "ReflectanceColumn", Row(paint));
            Click(grid, "ReflectanceColumn", Row(carpet));
            Type(map, "0.55", Keys.Escape);
            escaped = map.DialogResult;
            kept = map.MaterialMaps[0].Map.Values.Single(m => m.MaterialName == carpet).Reflectance;
            Click(grid, "ReflectanceColorColumn", Row(paint));
            Type(map, "ab", Keys.Enter);
            Click(grid, "ReflectanceColumn", Row(carpet));
            Type(map, "0.55", Keys.Enter);
            // Then the user goes two materials down with Enter twice (the form's own step down) and types 0.45 there; presses Up, F2 and types 0.35;
            // and double clicks the ceiling tile's reflectance and types 0.62.
            below = [.. new[] { 2, 1 }.Select(i => (string)grid.Rows[Row(carpet) + i].Cells["MaterialNameColumn"].FormattedValue)];
            Type(map, "", Keys.Enter);
            Type(map, "", Keys.Enter);
            Type(map, "0.45", Keys.Enter);
            Type(map, "", Keys.Up);
            Type(map, "", Keys.F2);
            Type(map, "0.35", Keys.Enter);
            Click(grid, "ReflectanceColumn", Row(tile), 2);
            Type(map, "0.62", Keys.Enter);
            // Then the user clicks the last material's reflectance, presses Enter to leave it and Enter again on that last row, and types 0.44.
            last = (string)grid.Rows[grid.RowCount - 1].Cells["MaterialNameColumn"].FormattedValue;
            Click(grid, "ReflectanceColumn", grid.RowCount - 1);
            Type(map, "", Keys.Enter);
            Type(map, "", Keys.Enter);
            Type(map, "0.44", Keys.Enter);
            ((Button)map.Controls.Find("btnOk", true).Single()).PerformClick();
        }, () => Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new MaterialMapCommand(), TaskDialogResult.CommandLink1)));
        Assert.Equal(DialogResult.None, escaped);
        Assert.Equal(0.356, kept.Value, 3);
        var stored = MaterialMap.Load(doc).Map;
        Assert.Equal(0.55, stored[carpet].Reflectance, 6);
        Assert.Equal(0.909, stored[paint].Reflectance, 3);
        Assert.Equal([0.45, 0.35, 0.62], new[] { below[0], below[1], tile }.Select(m => Math.Round(stored[m].Reflectance, 6)));
        Assert.Equal(0.44, stored[last].Reflectance, 6);
    }

    [Fact]
    public void InstabaseHandsItsCatalogueAddressToTheBrowserAndTheResetAsksForAReset()
    {
        revit.Open();
        // No browser here: the shell refuses the address and the error form shows what was handed on.
        string Opened(ElumToolsCommand command) => Assert.Single(Closing(command, Result.Cancelled), f => f.Text.Contains("Could not open:")).Text;

        var catalogue = Opened(new LuminaireInstabaseCommand());
        Assert.Contains("Could not open:  https://photometry.vendor.example/IITC/?" + ApplicationData.License.InstabaseId, catalogue);
        Assert.DoesNotContain("reset", catalogue);
        Assert.Contains("/IITC/?" + ApplicationData.License.InstabaseId + "&reset=4", Opened(new LuminaireInstabaseResetCommand()));
    }

    [Fact]
    public void FolderCommandsCreateTheDownloadFolderAndStartExplorerOnTheirFolder()
    {
        revit.Open();
        var downloads = ApplicationData.FileSystem.PhotometricDataDownloadedFromInstabaseFolder;
        if (!downloads.EnumerateFileSystemInfos().Any()) downloads.Delete();

        // This machine has no Explorer.exe, so the start of the file browser is refused.
        Assert.Throws<Win32Exception>(() => revit.RunBehindLicence(new LuminaireOpenDownloadedFromInstabaseFolderCommand()));
        Assert.True(Directory.Exists(downloads.FullName));
        Assert.Throws<Win32Exception>(() => revit.RunBehindLicence(new LuminaireOpenLuminaireFamiliesFolderCommand()));
    }

    [Fact]
    public void TM32CommandAddsTheTM32ParametersToTheEditedFamily()
    {
        var doc = revit.Open();
        var family = doc.EditFamily((Family)doc.GetElement(new ElementId(1201L)));
        revit.UIApp.ActiveUIDocument = new UIDocument(family) { App = revit.UIApp };

        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new TM32Command()));
        Assert.NotNull(family.FamilyManager.get_Parameter("Rated Input Power"));
        Assert.NotNull(family.FamilyManager.get_Parameter("Color Rendering Index"));
    }

    /// <summary>
    /// The calc-points family kinds it upgrades have no family name or file, so the test stops at the first pick:
    /// after the message, the open dialog's title names the family to pick.
    /// </summary>
    [Fact]
    public void InitializeCalcPointsFamiliesAsksForTheCalcPointsFamilyAndStopsWhenThePickIsCancelled()
    {
        revit.Open();
        var shown = Closing(new InitializeCalcPointsFamiliesCommand(), Result.Cancelled);
        Assert.Equal(2, shown.Count);
        Assert.StartsWith("CalcPointsCalculationPointsFamily:", shown[1].Text);
        Assert.Contains("Revit Family (*.rfa)", shown[1].Text);
    }

    [Fact]
    public void LuminaireParserListsEveryLuminaire()
    {
        revit.Open();
        Assert.Equal(3, Assert.Single(Rows(Closing(new LuminaireParserCommand(), Result.Succeeded))));
    }

    [Fact]
    public void LightSourceInfoListsThePickedLuminairesLightSource()
    {
        revit.Open();
        Assert.Equal(1, Assert.Single(Rows(Closing(new LightSourceInfoCommand(), Result.Succeeded, "3101"))));
    }

    [Fact]
    public void ElementParametersShowsTheInstanceItsTypeAndItsFamily()
    {
        var doc = revit.Open();
        var instance = (FamilyInstance)doc.GetElement(new ElementId(3101L));
        var grids = Closing(new ElementParametersCommand(), Result.Succeeded, "3101");
        Assert.Equal(new[] { instance.Parameters.Size, instance.Symbol.Parameters.Size, instance.Symbol.Family.Parameters.Size }, Rows(grids));
        Assert.Contains(grids, g => g.Form.Text.Contains("1202 -- 2x4 4000 lm"));
    }

    [Fact]
    public void FaceInfoReportsThePickedFace()
    {
        revit.Open();
        var printed = new List<string>();
        UIHost.Print = printed.Add;
        try { Closing(new FaceInfoCommand(), Result.Succeeded, "2101"); }
        finally { UIHost.Print = Console.WriteLine; }
        Assert.Contains(printed, line => line.Contains("Area:  480"));
    }

    /// <summary>Runs a viewer command and returns the box of what its viewer showed, and the other forms' texts.</summary>
    (AxisAlignedBoundingBox3 Box, List<string> Others) Viewed(ElumToolsCommand command, Result expected, params string[] picks)
    {
        AxisAlignedBoundingBox3 box = null;
        var others = new List<string>();
        foreach (var (form, text) in Closing(command, expected, picks))
            if (form is ViewerForm viewer) box = viewer.Viewer1.ViewRenderer.Renderer.BoundingBox;
            else others.Add(text);
        Assert.NotNull(box);
        return (box, others);
    }

    [Fact]
    public void ElementViewerShowsTheSelectedElements()
    {
        revit.Open();
        revit.UIApp.ActiveUIDocument.Selection.SetElementIds([new ElementId(3101L)]);
        var (box, dialogs) = Viewed(new ElementViewerCommand(), Result.Succeeded);
        Assert.Equal(2, dialogs.Count);
        Assert.Equal(2, box.Maximum.X - box.Minimum.X, 3);
    }

    [Fact]
    public void RoomViewerShowsThePickedRoom()
    {
        revit.Open();
        var (box, _) = Viewed(new RoomViewerCommand(), Result.Succeeded, "3001");
        Assert.Equal(9, box.Maximum.Z - box.Minimum.Z, 3);
    }

    [Fact]
    public void ViewViewerShowsWhatTheActive3DViewShows()
    {
        var doc = revit.Open();
        var (box, messages) = Viewed(new ViewViewerCommand(), Result.Cancelled);
        Assert.Single(messages);
        var shown = new FilteredElementCollector(doc, doc.ActiveView.Id).WhereElementIsNotElementType()
            .Select(e => e.get_BoundingBox(doc.ActiveView)).Where(b => b != null).ToList();
        Assert.Equal(shown.Max(b => b.Max.X) - shown.Min(b => b.Min.X), box.Maximum.X - box.Minimum.X, 0);
    }
}
