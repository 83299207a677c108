/*
 * These tests run calc points commands inside a shared Revit session and check what the commands
 * leave in the model and on screen. Each test opens the model, queues element picks (and once a
 * point), then runs a command from behind the licence check with scripted task dialog answers.
 * Each form the command shows passes through Edit, which holds the user's changes for that test,
 * and is then accepted by its OK button or closed. Assertions then read back the calc points
 * definitions, the type names of the forms shown and, for previews, the screen pixels of the
 * form's OpenGL canvas.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core.CalcPoints;
using Valrefen.Revit;
using Xunit;
using Form = System.Windows.Forms.Form;

namespace ElumTools.Tests;

/// <summary>
/// Tests in the "Revit" collection run one at a time and share the RevitSession that xUnit passes
/// in. xUnit builds a new instance for each test, so Shown and Edit start fresh every test.
/// </summary>
[Collection("Revit")]
public class CalcPointsJobsTests(RevitSession revit)
{
    /// <summary>The forms the last run showed; an error dialog is closed and listed too.</summary>
    readonly List<Form> Shown = [];

    /// <summary>What the user changes on a form before pressing OK.</summary>
    Action<Form> Edit = _ => { };

    /// <summary>
    /// Runs the command from behind the licence check with the given picks and task dialog answers,
    /// pressing OK on each form it shows and closing a list.
    /// </summary>
    Result Run(ElumToolsCommand command, string[][] picks, params TaskDialogResult[] answers)
    {
        // Shown only ever holds the latest run's forms. Tests that call Run twice, such as
        // AddOfficePoints followed by another command, assert on the second run alone.
        Shown.Clear();
        // Each inner array is one pick, queued in the order given.
        // EditCalcPointsMultipleGivesPickedRegionsToTheInstanceChosenByName passes the instance
        // ids first and the rooms second.
        foreach (var pick in picks) UIHost.Picks.Enqueue(pick);
        // The result stays Failed unless the run assigns it.
        var result = Result.Failed;
        RevitSession.Answering(form =>
        {
            // The progress form is left alone: it is not listed, not edited and not closed.
            if (form.GetType().Name == "ElumToolsProgressForm") return;
            Shown.Add(form);
            Edit(form);
            // Find with true searches nested controls too. A form with no button named btnOK, such
            // as an error dialog or a list, is closed instead.
            if (form.Controls.Find("btnOK", true).FirstOrDefault() is System.Windows.Forms.Button ok) ok.PerformClick();
            else form.Close();
        }, () => result = revit.RunBehindLicence(command, answers));
        // Picks a run did not use are dropped so they cannot answer the next run's prompts.
        UIHost.Picks.Clear();
        return result;
    }

    /// <summary>
    /// The names are sorted, so assertions do not depend on the order the definitions come back in.
    /// </summary>
    static List<string> Names(Document doc) => doc.GetCalcPointsDefinitions().Select(i => i.CalcPointsDefinition.Name).OrderBy(n => n).ToList();

    List<string> ShownForms => Shown.Select(f => f.GetType().Name).ToList();

    /// <summary>
    /// Whether the form's preview, once drawn on opening, shows the whole calc points boundary (its orange
    /// region edges clear of the canvas's sides) with dark points inside it; a slow machine is given up to 10 s to draw.
    /// </summary>
    static bool PreviewShowsTheBoundaryAndPoints(Form form)
    {
        // Single throws unless the form holds exactly one canvas.
        var canvas = RevitSession.Descendants(form).OfType<Valrefen.Graphics.OpenGL.CanvasOpenGL>().Single();
        // 200 passes of 50 ms each give the 10 s limit.
        for (var i = 0; i < 200; i++)
        {
            // Pumping the message queue lets the form paint while the test thread waits.
            System.Windows.Forms.Application.DoEvents();
            Thread.Sleep(50);
            // Checks start on the ninth pass, after about 450 ms of pumping.
            if (i >= 8 && PreviewShows(canvas)) return true;
        }
        return false;
    }

    static bool PreviewShows(Valrefen.Graphics.OpenGL.CanvasOpenGL canvas)
    {
        using var shot = new System.Drawing.Bitmap(canvas.Width, canvas.Height);
        // CopyFromScreen reads what is actually on screen, so the canvas must be visible and
        // uncovered for the check to pass.
        using (var g = System.Drawing.Graphics.FromImage(shot)) g.CopyFromScreen(canvas.PointToScreen(System.Drawing.Point.Empty), System.Drawing.Point.Empty, canvas.Size);
        var pixels = (from x in Enumerable.Range(0, shot.Width) from y in Enumerable.Range(0, shot.Height) select (at: new System.Drawing.Point(x, y), c: shot.GetPixel(x, y))).ToList();
        // Orange means red above 200, green between 90 and 170, and blue below 60. For example,
        // (255, 128, 0) counts and (255, 200, 0) does not.
        var edges = pixels.Where(p => p.c.R > 200 && p.c.G is > 90 and < 170 && p.c.B < 60).Select(p => p.at).ToList();
        if (edges.Count == 0) return false;
        // The rectangle spans from the leftmost and topmost orange pixel to the rightmost and
        // bottommost.
        var boundary = System.Drawing.Rectangle.FromLTRB(edges.Min(p => p.X), edges.Min(p => p.Y), edges.Max(p => p.X), edges.Max(p => p.Y));
        // The orange box must lie inside the canvas less a 2-pixel margin. On a 400×300 canvas
        // that is (2, 2, 396, 296). A dark pixel has channels summing under 150, such as (40, 40,
        // 40) = 120, and must fall inside the orange box; it need not lie inside the region
        // itself.
        return new System.Drawing.Rectangle(2, 2, shot.Width - 4, shot.Height - 4).Contains(boundary) && pixels.Any(p => p.c.R + p.c.G + p.c.B < 150 && boundary.Contains(p.at));
    }

    CalcPointsDefinitionInstance AddOfficePoints(Document doc)
    {
        // Room 3001 is picked once. Assert.Single then requires exactly one definition, so this is
        // called on a freshly opened model.
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsRoomCommand(), [["3001"]]));
        return Assert.Single(doc.GetCalcPointsDefinitions());
    }

    [Fact]
    public void AddCalcPointsRoomPlacesAnInstanceHoldingTheRoomsDefinition()
    {
        var doc = revit.Open();
        var previewed = false;
        Edit = form => previewed = PreviewShowsTheBoundaryAndPoints(form);
        var instance = AddOfficePoints(doc);
        Assert.Equal(["CalcPointsForm"], ShownForms);
        Assert.True(previewed);
        Assert.Equal("101 Office", instance.CalcPointsDefinition.Name);
        // The single region's area must equal 300 to three decimal places.
        Assert.Equal(300, Assert.Single(instance.CalcPointsSimpleDefinition.Geometry.Regions).Area, 3);
        Assert.Equal(3001, Assert.Single(instance.AssociatedElements).Element.Id.Value);

        // The project, saved with the calc points family loaded and its instance placed, opens again with them,
        // enabled for the view's metric as before.
        bool Enabled(Document d) => d.GetCalcPointsDefinitions().Single().get_Enabled(d.ActiveView.GetCalculationMode(), d.ActiveView.GetCalcPointsMetric());
        var enabled = Enabled(doc);
        // The project is saved to a file in the current directory, overwriting it. The reopen
        // below uses the same relative name.
        doc.SaveAs(Path.GetFullPath("calc-points.model.json"), new SaveAsOptions { OverwriteExistingFile = true });
        doc.Close(false);
        var reopened = revit.UIApp.Application.OpenDocumentFile("calc-points.model.json");
        Assert.Equal(["101 Office"], Names(reopened));
        Assert.Equal(enabled, Enabled(reopened));
    }

    [Fact]
    public void AddingToABoundaryWithPointsEditsThemOrAddsAnotherInstance()
    {
        var doc = revit.Open();
        AddOfficePoints(doc);
        // The first command link keeps the one definition, editing the existing points.
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsRoomCommand(), [["3001"]], TaskDialogResult.CommandLink1));
        Assert.Single(doc.GetCalcPointsDefinitions());
        // The second command link places another instance, giving two.
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsRoomCommand(), [["3001"]], TaskDialogResult.CommandLink2));
        Assert.Equal(2, doc.GetCalcPointsDefinitions().Count);
    }

    [Fact]
    public void AddCalcPointsBoundaryTakesOnePickedBoundary()
    {
        var doc = revit.Open();
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsBoundaryCommand(), [["3002"]]));
        Assert.Equal(["102 Meeting"], Names(doc));
    }

    [Fact]
    public void AddCalcPointsBoundariesMakesOneInstancePerBoundaryOrOneForAll()
    {
        var doc = revit.Open();
        // The first command link makes one instance per picked boundary.
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsBoundariesCommand(), [["3001", "3002"]], TaskDialogResult.CommandLink1));
        Assert.Equal(["101 Office", "102 Meeting"], Names(doc));
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsBoundariesCommand(), [["3001", "3002"]], TaskDialogResult.CommandLink2));
        // The second command link adds one instance for both, named with the two names joined by
        // "; ". That name sorts between the other two because it starts with "101 Office".
        Assert.Equal(["101 Office", "101 Office; 102 Meeting", "102 Meeting"], Names(doc));
    }

    [Fact]
    public void AddCalcPointsFacePlacesFaceHostedPointsOverTheWholeFace()
    {
        var doc = revit.Open();
        // The face is chosen by this point rather than by an element pick.
        UIHost.Points.Enqueue(new XYZ(5, 5, 0));
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsFaceCommand(), [], TaskDialogResult.CommandLink2));
        Assert.Equal(["CalcPointsForm"], ShownForms);
        var instance = Assert.Single(doc.GetCalcPointsDefinitions());
        Assert.Equal(2101, instance.HostInfo.HostElement.Id.Value);
        // The region covers the whole 32 × 15 face, an area of 480.
        Assert.Equal(32 * 15, Assert.Single(instance.CalcPointsSimpleDefinition.Geometry.Regions).Area, 3);
    }

    [Fact]
    public void AddCalcPointsLinesTakesTheLinesOfPickedElements()
    {
        var doc = revit.Open();
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsLinesCommand(), [["3002"]]));
        var instance = Assert.Single(doc.GetCalcPointsDefinitions());
        Assert.Equal("Lines", instance.CalcPointsDefinition.Name);
        // The line is identified by the picked element's UniqueId.
        Assert.Equal(doc.GetElement(new ElementId(3002)).UniqueId, Assert.Single(instance.CalcPointsSimpleDefinition.Geometry.Lines).Id);
    }

    [Fact]
    public void AddCalcPointsProjectedProjectsFromPickedRegions()
    {
        var doc = revit.Open();
        var previewed = false;
        Valrefen.Core.Viewpoint? emptied = null;
        var errors = new List<string>();
        Edit = form =>
        {
            // Only the projected form is edited. Any other form, such as an error dialog, still
            // reaches Run's hook and is closed.
            if (form is not ProjectedCalcPointsForm) return;
            previewed = PreviewShowsTheBoundaryAndPoints(form);
            // The program shows an error in a dialog of its own, each time the preview draws; here it is listed.
            var show = Valrefen.Core.ValrefenExceptionSettings.ShowCallback;
            Valrefen.Core.ValrefenExceptionSettings.ShowCallback = x => errors.Add(x.ExceptionString);
            try
            {
                // The user ticks Maximum Projection Distance, still 0, so the preview draws no point; then types 5 into its box and leaves it.
                ProjectJobsTests.Click(form.Controls.Find("chkMaximumProjectionDistance", true).Single());
                // The preview is redrawn with the box ticked before its viewpoint is read. The
                // test later requires that viewpoint to be valid even with no points drawn.
                var viewer = RevitSession.Descendants(form).OfType<Valrefen.UI.OpenGL.Viewer>().Single();
                viewer.Refresh();
                emptied = viewer.Viewpoint;
                // The named control contains the actual TextBox, so that TextBox is found among
                // its descendants.
                var distance = RevitSession.Descendants(form.Controls.Find("txtMaximumProjectionDistance", true).Single()).OfType<System.Windows.Forms.TextBox>().Single();
                distance.Focus();
                distance.SelectAll();
                ProjectJobsTests.Type(form, "5", System.Windows.Forms.Keys.Tab);
            }
            finally { Valrefen.Core.ValrefenExceptionSettings.ShowCallback = show; }
        };
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsProjectedCommand(), [["5001"]], TaskDialogResult.CommandLink1));
        Assert.Equal(["ProjectedCalcPointsForm"], ShownForms);
        Assert.True(previewed);
        // No error may be raised while the preview redraws with a distance of 0 or 5.
        Assert.Empty(errors);
        Assert.True(emptied!.IsValid);
        var instance = Assert.Single(doc.GetCalcPointsDefinitions());
        Assert.Equal("Task Area", Assert.IsType<ProjectedDefinition>(instance.CalcPointsDefinition).Name);
        var points = instance.CalcPointsSeries.Series.SelectMany(s => s.Positions).ToList();
        // The task area, drawn 2.5 ft above the level, is projected down onto the floor's top, within the 5 ft typed.
        Assert.Equal(20, points.Count);
        Assert.All(points, p => Assert.Equal(0, p.Z, 6));
    }

    [Fact]
    public void ProjectedCalcPointsSpacingTypedKeyByKeyIsTakenOnLeavingTheBox()
    {
        var doc = revit.Open();
        bool? enabled = null;
        Edit = form =>
        {
            // Forms without the spacing box get no edit. SingleOrDefault throws if a form has two.
            if (form.Controls.Find("txtPointsSpacing", true).SingleOrDefault() is not { } spacing) return;
            // The user clicks into the spacing box, selects its text, types 0.6 and leaves the box with Tab.
            var box = RevitSession.Descendants(spacing).OfType<System.Windows.Forms.TextBox>().Single();
            box.Focus();
            box.SelectAll();
            ProjectJobsTests.Type(form, "0.6", System.Windows.Forms.Keys.Tab);
            // Recorded after Tab, this shows whether the form is still enabled once the typed
            // value has been taken.
            enabled = form.Enabled;
        };
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsProjectedCommand(), [["5001"]], TaskDialogResult.CommandLink1));
        Assert.True(enabled);
        Assert.Equal(0.6, Spacing(doc), 6);
    }

    [Fact]
    public void AddCalcPointsTopographyAndStairsProjectOntoThePickedElementsTops()
    {
        var doc = revit.Open();
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsTopographyCommand(), [["94002"]]));
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsStairsCommand(), [["94003"]]));
        // Run clears Shown, so only the stairs run's forms are compared here.
        Assert.Equal(["ProjectedCalcPointsForm"], ShownForms);
        // Each instance's points must share one height; Distinct().Single() throws otherwise. The
        // heights are then sorted.
        var tops = doc.GetCalcPointsDefinitions().Select(i => i.CalcPointsSeries.Series.SelectMany(s => s.Positions).Select(p => p.Z).Distinct().Single()).OrderBy(z => z);
        Assert.Equal([1.0, 3.0], tops.Select(z => Math.Round(z, 6)));
    }

    /// <summary>Doubles the point spacing on the calc points form, as a user types it.</summary>
    static void DoubleTheSpacing(Form form)
    {
        // Forms without this box are left unchanged. The value is set directly, not typed key by
        // key.
        if (form.Controls.Find("txtPointsSpacing", true).SingleOrDefault() is Valrefen.UI.ValrefenNumericTextbox spacing) spacing.Value *= 2;
    }

    /// <summary>
    /// Only the X of the point spacing is read, and exactly one definition must exist.
    /// </summary>
    static double Spacing(Document doc) => Assert.Single(doc.GetCalcPointsDefinitions()).CalcPointsSimpleDefinition.Options.RegionOptions.PointSpacing.X;

    [Fact]
    public void EditCalcPointsStoresTheEditOfThePickedElementsPointsAndEndsWhenThePickIsCancelled()
    {
        var doc = revit.Open();
        AddOfficePoints(doc);
        var spacing = Spacing(doc);
        var previewed = false;
        Edit = form => { previewed = PreviewShowsTheBoundaryAndPoints(form); DoubleTheSpacing(form); };
        // With no pick queued, the command ends Cancelled before any form shows.
        Assert.Equal(Result.Cancelled, Run(new EditCalcPointsCommand(), []));
        Assert.Empty(ShownForms);
        Assert.Equal(Result.Succeeded, Run(new EditCalcPointsCommand(), [["3001"]]));
        Assert.Equal(["CalcPointsForm"], ShownForms);
        Assert.True(previewed);
        Assert.Equal(2 * spacing, Spacing(doc), 6);
    }

    [Fact]
    public void EditCalcPointsMultipleStoresTheEditOfThePickedInstances()
    {
        var doc = revit.Open();
        var instance = AddOfficePoints(doc);
        var spacing = Spacing(doc);
        long? masked = null;
        Edit = form =>
        {
            DoubleTheSpacing(form);
            // The user opens the mask categories by the form's own button, goes Down to the first category's box, ticks it by Space and presses OK.
            if (form is CalcPointsForm) ProjectJobsTests.Click(form.Controls.Find("btnMaskCategoryForms", true).Single());
            if (form is not CategorySelectionForm categories) return;
            var grid = RevitSession.Descendants(categories).OfType<System.Windows.Forms.DataGridView>().Single();
            ProjectJobsTests.Type(categories, "", System.Windows.Forms.Keys.Down);
            // After Down, the current row's displayed name picks out the category whose id is
            // expected in MaskIds.
            masked = categories.CategoryElements.Single(c => c.CategoryName == (string)grid.CurrentRow.Cells["GridColumnCategoryName"].FormattedValue).Category.Id.Value;
            ProjectJobsTests.Space(categories);
        };
        // The pick is the placed instance's own element id, as text.
        Assert.Equal(Result.Succeeded, Run(new EditCalcPointsMultipleCommand(), [[instance.Instance.Id.Value.ToString()]]));
        Assert.Equal(["CalcPointsForm", "CategorySelectionForm"], ShownForms);
        Assert.Equal(2 * spacing, Spacing(doc), 6);
        Assert.Equal([$"Category_{masked}"], Assert.Single(doc.GetCalcPointsDefinitions()).CalcPointsSimpleDefinition.Options.MaskIds);
    }

    [Fact]
    public void EditCalcPointsMultipleGivesPickedRegionsToTheInstanceChosenByName()
    {
        var doc = revit.Open();
        Assert.Equal(Result.Succeeded, Run(new AddCalcPointsBoundariesCommand(), [["3001", "3002"]], TaskDialogResult.CommandLink1));
        // The user chooses the office's points by name, selects regions (both rooms) and presses OK on the form shown again.
        Edit = form =>
        {
            if (form is not CalcPointsForm) return;
            var names = (System.Windows.Forms.ComboBox)form.Controls.Find("cbxName", true).Single();
            names.SelectedIndex = names.Items.Cast<string>().ToList().IndexOf("101 Office");
            // Selecting regions hides the form. When it shows again, the OK click is posted with
            // BeginInvoke so it runs after the form has finished showing.
            form.VisibleChanged += (_, _) => { if (form.Visible) form.BeginInvoke(new Action(() => ProjectJobsTests.Click(form.Controls.Find("btnOK", true).Single()))); };
            // This click takes the second queued pick, the two rooms.
            ProjectJobsTests.Click(form.Controls.Find("btnSelectRegions", true).Single());
        };
        var ids = doc.GetCalcPointsDefinitions().Select(i => i.Instance.Id.Value.ToString()).ToArray();
        Assert.Equal(Result.Succeeded, Run(new EditCalcPointsMultipleCommand(), [ids, ["3001", "3002"]]));
        Assert.Equal(["CalcPointsForm"], ShownForms);
        // One instance ends with both rooms' regions and the other keeps its one, giving counts of
        // 1 and 2 once sorted.
        Assert.Equal([1, 2], doc.GetCalcPointsDefinitions().Select(i => i.CalcPointsSimpleDefinition.Geometry.Regions.Count()).OrderBy(n => n));
    }

    [Fact]
    public void PointsAndSpatialMapModesSwitchTheActiveView()
    {
        var doc = revit.Open();
        Assert.Equal(Result.Succeeded, Run(new SpatialMapModeCommand(), []));
        Assert.True(ViewWrapper.Create(doc.ActiveView).SpatialMapMode);
        Assert.Equal(Result.Succeeded, Run(new PointsModeCommand(), []));
        Assert.False(ViewWrapper.Create(doc.ActiveView).SpatialMapMode);
    }

    [Fact]
    public void ProjectCalcPointDefinitionProjectsThePickedInstance()
    {
        var doc = revit.Open();
        var instance = AddOfficePoints(doc);
        using (var transaction = new Transaction(doc, "Clear"))
        {
            transaction.Start();
            // The stored series is cleared so the points checked below can only come from the
            // command.
            instance.CalcPointsSeries = null;
            transaction.Commit();
        }
        Assert.Equal(Result.Succeeded, Run(new ProjectCalcPointDefinitionCommand(), [[instance.Instance.Id.Value.ToString()]]));
        Assert.Empty(ShownForms);
        Assert.NotEmpty(Assert.Single(doc.GetCalcPointsDefinitions()).CalcPointsSeries.Series.SelectMany(s => s.Positions));
    }

    [Fact]
    public void PortalViewerShowsThePortalOfAPickedWindow()
    {
        var doc = revit.Open();
        Assert.Equal(Result.Succeeded, Run(new PortalViewerCommand(), [["94006"]]));
        // The grid is looked for among the form's direct controls, not nested ones.
        var grid = Assert.Single(Shown).Controls.OfType<System.Windows.Forms.DataGridView>().Single();
        var portal = Assert.IsType<DaylightPortal>(Assert.Single(grid.Rows.Cast<System.Windows.Forms.DataGridViewRow>()).DataBoundItem);
        Assert.Equal(2001, portal.Host.Id.Value);
        Assert.True(portal.IsValid);
        // Its glazing, all parts together, lies where the window stands in the model.
        var (window, glazing) = (doc.GetElement(new ElementId(94006L)).get_BoundingBox(null), new Valrefen.Core.AxisAlignedBoundingBox3(portal.AllGeometry));
        // Only X and Z are compared against the window's box, with 1e-6 of slack; Y is not
        // checked.
        Assert.True(window.Min.X - 1e-6 <= glazing.Minimum.X && glazing.Maximum.X <= window.Max.X + 1e-6 && window.Min.Z - 1e-6 <= glazing.Minimum.Z && glazing.Maximum.Z <= window.Max.Z + 1e-6);
    }

    [Fact]
    public void RoomAssociationListsPickedBoundariesWithTheirRooms()
    {
        revit.Open();
        Assert.Equal(Result.Succeeded, Run(new RoomAssociationCommand(), [["3001", "5001"]]));
        var grid = Assert.Single(Shown).Controls.OfType<System.Windows.Forms.DataGridView>().Single();
        // A boundary with no room gives an empty second cell, because null in the interpolated
        // string prints as nothing, hence "Task Area/".
        Assert.Equal(["Office/Office", "Task Area/"], grid.Rows.Cast<System.Windows.Forms.DataGridViewRow>().Select(r => $"{r.Cells[0].Value}/{r.Cells[1].Value}"));
    }
}
