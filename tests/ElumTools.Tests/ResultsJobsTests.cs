/*
 * Tests for the results commands, each run through revit.RunBehindLicence. Most start from
 * CalcPointsWithResults, which places calc points over room 3001 and stores a 500 value on every
 * point; the tests then run view, toggle, metric, light-component, spatial-map, print and viewer
 * commands. The checks read the view's persisted results info, the display primitives the view
 * holds for the instance, or the files a command writes. Forms a command shows are handled by
 * RevitSession.Answering: its first delegate acts on each form while the second runs the command.
 * Picks a command asks for come from the UIHost.Picks queue, filled before the run.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core.CalcPoints;
using Valrefen.Helios;
using Valrefen.Revit;
using Xunit;
using Form = System.Windows.Forms.Form;

namespace ElumTools.Tests;

/// <summary>
/// Being in the "Revit" collection, these tests share the RevitSession fixture with the other Revit
/// tests, and xUnit runs them one after another, never in parallel.
/// </summary>
[Collection("Revit")]
public class ResultsJobsTests(RevitSession revit)
{
    /// <summary>
    /// Searches the whole control tree by name; Single throws if the name is missing or appears
    /// twice, so a renamed button fails the test here rather than silently doing nothing.
    /// </summary>
    static void Press(Form form, string button) => ((System.Windows.Forms.Button)form.Controls.Find(button, true).Single()).PerformClick();

    /// <summary>
    /// Opens the model, places calc points over the Office with the default definition as adding them
    /// does (the calc points form left aside), then stores a calculation's
    /// illuminance results on them as the calculation's import does.
    /// </summary>
    CalcPointsDefinitionInstance CalcPointsWithResults()
    {
        // Every caller starts from the model as revit.Open returns it, so calc points from an
        // earlier test do not carry over through this helper.
        var doc = revit.Open();
        // Element 3001 is the room the points cover; its boundary becomes the definition's
        // geometry below, and its name becomes the definition's name.
        var office = BoundaryElement.Create(new ElementInfo(doc.GetElement(new ElementId(3001))));
        // InvokeTransaction hands back the lambda's value, so the placed wrapper leaves the
        // transaction that created it.
        var instance = doc.InvokeTransaction(() =>
        {
            // Placement goes through the same level-hosted routine the add command uses, in the
            // active view, without the calc points form.
            var placed = CalcPointsDefinitionInstance.Create(AddEditCalcPoints.PlaceNewLevelHostedInstance(doc, office, doc.ActiveView));
            // The definition's id is set to the instance's UniqueId; tests later look for that id
            // in the view's enabled list and in the exported points file.
            placed.CalcPointsDefinition = CalcPointsForm.GetDefaultSimpleDefinition(Metric.Illuminance, ElumToolsSettingsType.DefaultCalcPointsSettings)
                .WithName(office.Name).WithId(placed.Instance.UniqueId).WithGeometry(new SimpleGeometry(office.Boundary));
            // Builds the instance's series from the new geometry; the results below are made per
            // series, so they need this step first.
            placed.UpdateCalcPointsLevelHostedGeometry(true, false, null);
            return placed;
        }, "Add calc points");
        // The mode is taken as a string for each SeriesResult and as a value for
        // AddUpdateSeriesResults; both come from the same view, so they agree.
        var mode = doc.ActiveView.GetCalculationMode().ToString();
        var series = instance.CalcPointsSeries.Series;
        // One result per series with one 500.0 per position, so a series of 12 points receives 12
        // values of 500 and the counts always line up.
        var results = series.Select(s => new SeriesResult(s.Positions.Select(_ => 500.0), "1", s.Id, s.DefinitionId, "calculation", mode, Metric.Illuminance, DateTime.UtcNow)).ToList();
        // The import runs in its own transaction after placement, because the series it writes
        // against must already exist.
        doc.InvokeTransaction(() => instance.AddUpdateSeriesResults(doc.ActiveView.GetCalculationMode(), series, results), "Import");
        // A new wrapper is built from the element after both transactions, rather than the one
        // used during the import.
        return CalcPointsDefinitionInstance.Create(instance.Instance);
    }

    [Fact]
    public void ViewResultsShowsHidesAndShowsAgainTheActiveViewsResults()
    {
        var instance = CalcPointsWithResults();
        var doc = instance.Instance.Document;
        var view = doc.ActiveView;
        // The command flips the view's results visibility on each run: this first run turns it on
        // and builds display primitives.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ViewCalculationResultsCommand()));
        Assert.True(CalcPointsPersistentDisplayManager.FindViewResultsInfo(doc, view.UniqueId).ResultsVisible);
        Assert.NotEmpty(doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(view, instance).Primitives);

        // A second run turns visibility off, and the display then holds no info at all for the
        // instance, not an empty list.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ViewCalculationResultsCommand()));
        Assert.False(CalcPointsPersistentDisplayManager.FindViewResultsInfo(doc, view.UniqueId).ResultsVisible);
        Assert.Null(doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(view, instance));

        // A third run shows the results again, proving the toggle goes both ways.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ViewCalculationResultsCommand()));
        Assert.NotEmpty(doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(view, instance).Primitives);
    }

    [Fact]
    public void ToggleResultsSelectTogglesThePickedCalcPointsResults()
    {
        var instance = CalcPointsWithResults();
        var doc = instance.Instance.Document;
        // The pick is the instance's element id as text, the form UIHost.Picks hands back to the
        // command's selection.
        UIHost.Picks.Enqueue([instance.Instance.Id.ToString()]);
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ToggleResultsSelectCommand()));
        Assert.NotEmpty(doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(doc.ActiveView, instance).Primitives);
        Assert.Contains(instance.CalcPointsDefinition.Id, CalcPointsPersistentDisplayManager.FindViewResultsInfo(doc, doc.ActiveView.UniqueId).EnabledCalcPointInstanceIds);

        // Toggled off again, the view's only shown set stays off when the view's metric is changed.
        UIHost.Picks.Enqueue([instance.Instance.Id.ToString()]);
        // The same pick toggles the instance off again, leaving the view with no enabled set.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ToggleResultsSelectCommand()));
        // Changing the metric rebuilds the view's display; the check after it proves the rebuild
        // does not bring back a set the user turned off.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ChangeMetricIlluminanceCommand()));
        Assert.Null(doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(doc.ActiveView, instance));
    }

    [Fact]
    public void DefaultResultsShowEveryResultOfTheView()
    {
        var instance = CalcPointsWithResults();
        var doc = instance.Instance.Document;
        // Unlike the toggle, this command takes no pick and still shows the instance's results.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ViewCalculationResultsDefaultCommand()));
        Assert.True(CalcPointsPersistentDisplayManager.FindViewResultsInfo(doc, doc.ActiveView.UniqueId).ResultsVisible);
        Assert.NotEmpty(doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(doc.ActiveView, instance).Primitives);
    }

    [Fact]
    public void SpatialMapModeRedrawsTheShownResultsOnFaces()
    {
        var instance = CalcPointsWithResults();
        var doc = instance.Instance.Document;
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ViewCalculationResultsCommand()));
        // ToList keeps a snapshot, so the comparison after the mode change sees the old primitives
        // even if the display replaces them.
        var points = doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(doc.ActiveView, instance).Primitives.ToList();

        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new SpatialMapModeCommand()));
        var map = doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(doc.ActiveView, instance).Primitives.ToList();
        Assert.NotEmpty(map);
        // xUnit compares the two lists item by item, so this passes only if the spatial map draws
        // something other than the point markers.
        Assert.NotEqual(points, map);
    }

    [Fact]
    public void RenderingManagerDeletesTheRenderingTheUserDeletes()
    {
        var doc = revit.Open();
        // A GUID file name in the temp folder keeps runs from colliding; both calculations are
        // saved against this one file.
        var rendering = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".rsf");
        File.WriteAllText(rendering, "radiosity solution");
        var manager = new CalculationManager(doc);
        foreach (var id in new[] { "office", "meeting" })
            doc.InvokeTransaction(() => manager.SaveCalculation(new CalculationInfo { Id = id, Name = id, Mode = CalculationMode.Default, CalculatedUtc = DateTime.UtcNow }, rendering), "Save calculation");
        // Both saved calculations must report a rendering before the form runs, so the single
        // result afterwards comes from the delete.
        Assert.Equal(2, manager.FindAllCalculationsWithRendering().Count);

        void Delete(Form form)
        {
            var grid = form.Controls.Find("grdCalculations", true).Single().Controls.OfType<System.Windows.Forms.DataGridView>().Single();
            // Selecting row 0 and making its actions cell current mirrors the user picking that
            // row before its buttons appear.
            grid.Rows[0].Selected = true;
            var actions = grid.Columns.Cast<System.Windows.Forms.DataGridViewColumn>().Single(c => c.Name == "ActionsColumn").Index;
            grid.CurrentCell = grid.Rows[0].Cells[actions];
            // Setting CurrentCell in code does not raise CellClick, so the protected OnCellClick
            // is invoked through reflection to show the row's action buttons.
            typeof(System.Windows.Forms.DataGridView).GetMethod("OnCellClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)!
                .Invoke(grid, [new System.Windows.Forms.DataGridViewCellEventArgs(actions, 0)]);
            // The Delete button is looked for among the grid's grandchild controls, where the
            // row's action buttons are hosted; Single fails if it appears twice.
            grid.Controls.Cast<System.Windows.Forms.Control>().SelectMany(c => c.Controls.Cast<System.Windows.Forms.Control>())
                .OfType<System.Windows.Forms.Button>().Single(b => b.Text == "Delete").PerformClick();
            Press(form, "btnOk");
        }
        // Set inside the command's delegate; Failed is only its value before the command returns.
        var result = Result.Failed;
        RevitSession.Answering(Delete, () => result = revit.RunBehindLicence(new RenderingManagerCommand()));
        Assert.Equal(Result.Succeeded, result);
        // One press of a row's Delete removes that rendering only.
        Assert.Single(manager.FindAllCalculationsWithRendering());
        // After the delete, the calculation with id "office" can still be found.
        Assert.NotNull(manager.FindCalculationInfo("office"));
    }

    [Fact]
    public void CreateScheduleMakesTheNamedScheduleOfThePickedResultsTheActiveView()
    {
        CalcPointsWithResults();
        var lists = new Dictionary<string, List<string>>();
        void Create(Form form)
        {
            // The user ticks the default mode, illuminance and its average, and names the schedule.
            foreach (var (name, tick) in new[] { ("chkList_CalculationModes", "Default"), ("chkList_Metrics", "Illuminance"), ("chkList_Statistics", "Average") })
            {
                // Item names are recorded before ticking, so the Distinct check after the run
                // covers each list as shown.
                var list = (System.Windows.Forms.CheckedListBox)form.Controls.Find(name, true).Single();
                lists[name] = list.Items.Cast<object>().Select(i => i.ToString()).ToList();
                // IndexOf gives -1 when the item is missing, and SetItemChecked then throws, so a
                // list without the expected entry fails here.
                list.SetItemChecked(lists[name].IndexOf(tick), true);
            }
            form.Controls.Find("ScheduleNameTxtBox", true).Single().Text = "Office Results";
            Press(form, "btnCreate");
        }
        var result = Result.Failed;
        RevitSession.Answering(Create, () => result = revit.RunBehindLicence(new CreateScheduleCommand()));
        Assert.Equal(Result.Succeeded, result);
        // Distinct keeps order, so equal sequences mean no list showed any entry twice.
        Assert.All(lists.Values, items => Assert.Equal(items.Distinct(), items));
        var schedule = Assert.IsType<ViewSchedule>(revit.UIApp.ActiveUIDocument.ActiveView);
        Assert.Equal("Office Results", schedule.Name);
        // The schedule holds one field whose name joins the mode, the metric and the statistic
        // ticked in the form.
        Assert.Equal(["Default Illuminance Average"], Enumerable.Range(0, schedule.Definition.GetFieldCount()).Select(i => schedule.Definition.GetField(i).GetName()));

        // With the new schedule selected, the property command must succeed; nothing beyond its
        // result is checked.
        revit.UIApp.ActiveUIDocument.Selection.SetElementIds([schedule.Id]);
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new SchedulePropertyCommand()));
    }

    [Fact]
    public void ElementViewInfoListsThePickedElementsAgainstTheView()
    {
        var doc = revit.Open();
        UIHost.Picks.Enqueue(["3101"]);
        var rows = new List<string>();
        void Read(Form form)
        {
            // This grid sits directly on the form, not in a panel, so only the form's own controls
            // are searched.
            var grid = form.Controls.OfType<System.Windows.Forms.DataGridView>().Single();
            foreach (System.Windows.Forms.DataGridViewRow row in grid.Rows) rows.Add($"{row.Cells["FamilyName"].Value} {row.Cells["ViewName"].Value} {row.Cells["HiddenInView"].Value}");
            form.Close();
        }
        var result = Result.Failed;
        RevitSession.Answering(Read, () => result = revit.RunBehindLicence(new ElementViewInfoCommand()));
        Assert.Equal(Result.Succeeded, result);
        // One row for the picked element 3101: its family, the active view's name and False for
        // hidden.
        Assert.Equal([$"LED Troffer {doc.ActiveView.Name} False"], rows);
    }

    [Fact]
    public void MetricCommandsSetTheActiveViewsMetricWhileItsResultsAreShown()
    {
        var instance = CalcPointsWithResults();
        var doc = instance.Instance.Document;
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ViewCalculationResultsCommand()));
        var shown = new List<string>();
        // Illuminance comes last, so the view ends on the metric its results were imported with
        // and the display can show them again.
        foreach (var command in new ChangeMetricCommand[] { new ChangeMetricExitanceCommand(), new ChangeMetricDaylightFactorCommand(),
            new ChangeMetricLuminanceDiffuseCommand(), new ChangeMetricUnifiedGlareRatingCommand(), new ChangeMetricCylindricalIlluminanceCommand(),
            new ChangeMetricCylindricalIlluminanceToIlluminanceCommand(), new ChangeMetricPhotosyntheticPhotonFluxDensityCommand(), new ChangeMetricIlluminanceCommand() })
        {
            // Any form a metric command shows is recorded and closed; the empty list afterwards
            // proves none appeared.
            RevitSession.Answering(form => { shown.Add(string.Join(" ", RevitSession.Descendants(form).Select(c => c.Text).Prepend(form.Text))); form.Close(); },
                () => Assert.Equal(Result.Succeeded, revit.RunBehindLicence(command)));
            // Each command exposes its Metric, and the view must take it right away, not only when
            // results are redrawn.
            Assert.Equal(command.Metric, doc.ActiveView.GetCalcPointsMetric());
        }
        Assert.Empty(shown);
        // The illuminance results show again; daylight factors are labelled in percent, as their values are shown.
        Assert.NotEmpty(doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(doc.ActiveView, instance).Primitives);
        var manager = Autodesk.Revit.DB.Analysis.SpatialFieldManager.GetSpatialFieldManager(doc.ActiveView);
        // The daylight factor schema is found by the name ViewResults builds for the default mode
        // and that metric; Single fails if it is missing or registered twice.
        var daylightFactor = manager.GetRegisteredResults().Select(manager.GetResultSchema).Single(r => r.Name == ViewResults.ResultsSchemaName(CalculationMode.Default, Metric.DaylightFactor));
        // UnitNames is not public on AnalysisResultSchema, so it is read through reflection; it
        // must hold the single label "%".
        Assert.Equal(["%"], (IList<string>)typeof(Autodesk.Revit.DB.Analysis.AnalysisResultSchema).GetField("UnitNames", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)!.GetValue(daylightFactor));
    }

    [Fact]
    public void LightComponentCommandsSetAndResetTheActiveViewsComponent()
    {
        var doc = revit.Open();
        // Direct only and global illumination set the view's component to Direct and Composite.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new DirectOnlyCommand()));
        Assert.Equal(HR_DisplayComponent.Direct, doc.ActiveView.GetLightComponent());
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new GlobalIlluminationCommand()));
        Assert.Equal(HR_DisplayComponent.Composite, doc.ActiveView.GetLightComponent());

        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new EmergencyModeCommand()));
        // The reset after emergency mode returns the view to Direct, not to the Composite set
        // before it.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ResetLightComponentCommand()));
        Assert.Equal(HR_DisplayComponent.Direct, doc.ActiveView.GetLightComponent());
        // Once the view shows spatial maps, the reset still follows the emergency mode.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new GlobalIlluminationCommand()));
        // Spatial map mode changes how results are drawn; the reset afterwards must still give
        // Direct.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new SpatialMapModeCommand()));
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ResetLightComponentCommand()));
        Assert.Equal(HR_DisplayComponent.Direct, doc.ActiveView.GetLightComponent());
    }

    [Fact]
    public void DaylightingParametersAreStoredInTheProjectOnOK()
    {
        var doc = revit.Open();
        var result = Result.Failed;
        // Every form shown is answered by pressing its btnOK; after that the project settings
        // report daylighting enabled.
        RevitSession.Answering(form => Press(form, "btnOK"), () => result = revit.RunBehindLicence(new DaylightingParametersCommand()));
        Assert.Equal(Result.Succeeded, result);
        Assert.True(doc.ProjectInformationElumTools().ProjectSettings().Daylighting.DaylightEnabled);
    }

    [Fact]
    public void PrintResultWritesAPlansShownResultsAndAViewWithoutResultsToOnePdf()
    {
        var instance = CalcPointsWithResults();
        var doc = instance.Instance.Document;
        var plan = (View)doc.GetElement(new ElementId(4002L));
        // Plan 4002 becomes active so the results command shows results in it before the print.
        revit.UIApp.ActiveUIDocument.ActiveView = plan;
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ViewCalculationResultsCommand()));
        // A fresh GUID folder under temp, so Results.pdf can only come from this run.
        var folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        var others = new List<string>();
        void Export(Form form)
        {
            // Any form other than the export options is recorded and closed, and must not occur.
            if (form is not PDFExportOptionsForm) { others.Add(form.Text); form.Close(); return; }
            form.Controls.Find("txtFolder", true).Single().Text = folder;
            form.Controls.Find("txtFileName", true).Single().Text = "Results";
            ((System.Windows.Forms.CheckBox)form.Controls.Find("chkOpenFile", true).Single()).Checked = false;
            var views = (System.Windows.Forms.CheckedListBox)form.Controls.Find("chkListViews", true).Single();
            // "Level 1 Ceiling" is ticked as a second view; the label check below shows it reached
            // the same PDF.
            views.SetItemChecked(views.Items.IndexOf("Level 1 Ceiling"), true);
            Press(form, "btnOk");
        }
        var result = Result.Failed;
        RevitSession.Answering(Export, () => result = revit.RunBehindLicence(new PrintResultCommand()));
        Assert.Equal(Result.Succeeded, result);
        Assert.Empty(others);
        // The PDF is read as text; its "%PDF" header and the view labels can be found as plain
        // strings.
        var pdf = File.ReadAllText(Path.Combine(folder, "Results.pdf"));
        Assert.StartsWith("%PDF", pdf);
        Assert.Contains("Level 1 Ceiling: ", pdf);
        // A marker and a value label stood at each point while the plan printed; the command rolls them back after.
        var points = instance.CalcPointsSeries.Series.Sum(s => s.Positions.Count());
        // The PDF records a count of elements per view in the form "Level 1: N elements", and the
        // number is parsed from it.
        var printed = int.Parse(System.Text.RegularExpressions.Regex.Match(pdf, "Level 1: ([0-9]+) elements").Groups[1].Value);
        // Counted after the command, the plan holds its own elements again, so the printed count
        // must exceed them by two per point; 40 elements and 25 points give 40 + 50 = 90.
        Assert.Equal(new FilteredElementCollector(doc, plan.Id).GetElementCount() + 2 * points, printed);
    }

    [Fact]
    public void PrintResultPreparesTwoPlansThatShowResultsInOneDisplayStyle()
    {
        var doc = CalcPointsWithResults().Instance.Document;
        foreach (var id in new[] { 4003L, 4002L })
        {
            // Results are shown in both plans, 4003 and 4002, so the print prepares two plans in
            // one display style.
            revit.UIApp.ActiveUIDocument.ActiveView = (View)doc.GetElement(new ElementId(id));
            Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ViewCalculationResultsCommand()));
        }
        var folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        void Export(Form form)
        {
            form.Controls.Find("txtFolder", true).Single().Text = folder;
            ((System.Windows.Forms.CheckBox)form.Controls.Find("chkOpenFile", true).Single()).Checked = false;
            var views = (System.Windows.Forms.CheckedListBox)form.Controls.Find("chkListViews", true).Single();
            views.SetItemChecked(views.Items.IndexOf("Level 1 Ceiling"), true);
            Press(form, "btnOk");
        }
        // Each plan's copy of the style's text type, made small for printing, takes a name of its own.
        var copies = new List<string>();
        // Every TextNoteType added while the command runs is collected by name through the
        // application's DocumentChanged event.
        void Copied(object sender, Autodesk.Revit.DB.Events.DocumentChangedEventArgs e) => copies.AddRange(e.GetAddedElementIds().Select(doc.GetElement).OfType<TextNoteType>().Select(t => t.Name));
        doc.Application.DocumentChanged += Copied;
        // The handler is removed in finally, so later tests in the shared session never receive
        // it, even when the command fails.
        try { RevitSession.Answering(Export, () => Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new PrintResultCommand()))); }
        finally { doc.Application.DocumentChanged -= Copied; }
        // Two distinct names means each plan's copy of the text type received a name of its own.
        Assert.Equal(2, copies.Distinct().Count());
    }

    [Fact]
    public void ViewRenderingHandsThePickedRoomsRenderingAndCalcPointsToTheViewer()
    {
        var instance = CalcPointsWithResults();
        var doc = instance.Instance.Document;
        var saved = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(saved);
        // The rendering file sits under its own GUID folder, and the calculation saved below
        // points at it.
        File.WriteAllText(Path.Combine(saved, "Office.rsf"), "radiosity solution");
        var info = new CalculationInfo { Id = "office", Name = "Rendered Office", Mode = CalculationMode.Default, CalculatedUtc = DateTime.UtcNow,
            CalculationSettings = new HeliosCalculationSettings { CalcPointsLayerId = CalculationMode.Default.ToString() } };
        // The calculation depends on room 3001 and on the calc points instance; the pick of 3001
        // below finds it through them.
        info.DependencyInfo.OriginatingElementIds.Add(doc.GetElement(new ElementId(3001L)).UniqueId);
        info.DependencyInfo.CalcPointsInstanceIds.Add(instance.Instance.UniqueId);
        doc.InvokeTransaction(() => new CalculationManager(doc).SaveCalculation(info, Path.Combine(saved, "Office.rsf")), "Save calculation");

        // The output folder is shared with earlier runs, so only files written after this moment
        // count.
        var since = DateTime.UtcNow;
        UIHost.Picks.Enqueue(["3001"]);
        // An error form is noted and closed rather than left waiting for an answer.
        var errors = new List<string>();
        // Any form shown during the run, error or otherwise, is recorded and closed, and the list
        // must stay empty.
        RevitSession.WithoutViewerWindow(() => RevitSession.Answering(form => { errors.Add(string.Join(" ", RevitSession.Descendants(form).Select(c => c.Text))); form.Close(); },
            () => Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ViewRenderingCommand()))));

        Assert.Empty(errors);
        // The viewer is handed the rendering, the task and, as no calc points file was stored with the calculation,
        // the room's calc points results beside them.
        var calculations = Path.Combine(ApplicationData.FileSystem.UserLocalTemporaryFolder.FullName, "Calculations");
        // The rendering is copied under the calculation's name, "Rendered Office.rsf", somewhere
        // below the Calculations folder; Single fails if none or several were written since the
        // start.
        var rendering = Assert.Single(Directory.GetFiles(calculations, "Rendered Office.rsf", SearchOption.AllDirectories), f => File.GetLastWriteTimeUtc(f) >= since);
        Assert.Equal("radiosity solution", File.ReadAllText(rendering));
        // The calc points file beside the rendering holds the definition id, showing the room's
        // results went to the viewer with it.
        Assert.Contains(instance.CalcPointsDefinition.Id, File.ReadAllText(Path.Combine(Path.GetDirectoryName(rendering)!, "CalcPointsResults.pts")));
        // The task file shares the rendering's base name, differing only in extension.
        Assert.True(File.Exists(Path.ChangeExtension(rendering, ".task")));
    }

    [Fact]
    public void SelectViewsTestCommandSaysNoViewsAreSelectedOutsideTheProjectBrowser()
    {
        revit.Open();
        var shown = new List<string>();
        // Each form's message box text is recorded before the form is closed; exactly one message
        // must be shown.
        RevitSession.Answering(form => { shown.Add(RevitSession.MessageBoxText(form)); form.Close(); },
            () => Assert.Equal(Result.Cancelled, revit.RunBehindLicence(new SelectViewsTestCommand())));
        Assert.Equal(["No views selected"], shown);
    }
}
