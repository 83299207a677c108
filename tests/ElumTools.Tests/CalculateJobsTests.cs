using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.Revit;
using Xunit;
using Form = System.Windows.Forms.Form;

namespace ElumTools.Tests;

/// <summary>
/// The calculate jobs, from behind the licence check: each exports its environment, writes the
/// calculation task beside it and hands both to the calculation viewer, a program of its own. Here
/// the child process that starts the viewer is ended before its Main (RevitSession.WithoutViewerWindow),
/// so no viewer window opens; the test reads what was handed over.
/// </summary>
[Collection("Revit")]
public class CalculateJobsTests(RevitSession revit)
{
    readonly List<string> Errors = new();

    Result Calculate(ElumToolsCommand command, Action<Form>? answer = null, params TaskDialogResult[] answers)
    {
        var result = Result.Failed;
        // Progress forms (modeless) are left alone; an error or an unexpected dialog is noted and closed.
        RevitSession.WithoutViewerWindow(() => RevitSession.Answering(form =>
        {
            if (answer != null && form is not Valrefen.UI.ExceptionForm) answer(form);
            else if (form.Modal)
            {
                Errors.Add(string.Join(" ", RevitSession.Descendants(form).Select(c => c.Text)));
                form.Close();
            }
        }, () => result = revit.RunBehindLicence(command, answers)));
        return result;
    }

    /// <summary>The task of the calculation that the element started, read from the file beside its environment.</summary>
    static CalculationTask TaskOf(Element element)
    {
        var id = element.CalculationOriginatingElementInfo?.CalculationId;
        Assert.NotNull(id);
        var calculations = Path.Combine(ApplicationData.FileSystem.UserLocalTemporaryFolder.FullName, "Calculations");
        return Directory.GetFiles(calculations, "*.task", SearchOption.AllDirectories)
            .Select(f => new ValrefenDataContractSerializer<CalculationTask>().LoadFile(f, null)?.DataObject)
            .Single(t => t?.CalculationId == id);
    }

    /// <summary>The tasks written since the given time for environments of that name.</summary>
    static List<CalculationTask> TasksSince(DateTime since, string environmentName)
    {
        var calculations = Path.Combine(ApplicationData.FileSystem.UserLocalTemporaryFolder.FullName, "Calculations");
        return Directory.GetFiles(calculations, environmentName + ".task", SearchOption.AllDirectories).Where(f => File.GetLastWriteTimeUtc(f) >= since)
            .Select(f => new ValrefenDataContractSerializer<CalculationTask>().LoadFile(f, null).DataObject).ToList();
    }

    // Mono's embedding API: sets the arguments Environment.GetCommandLineArgs returns.
    [System.Runtime.InteropServices.DllImport("__Internal")]
    static extern int mono_runtime_set_main_args(int argc, string[] argv);

    /// <summary>Clicks the button named or labelled so, where the form has one.</summary>
    static void Click(Form form, string button) =>
        RevitSession.Descendants(form).OfType<Button>().FirstOrDefault(b => b.Name == button || b.Text.Replace("&", "") == button)?.PerformClick();


    [Fact]
    public void CalculateBoundaryCommandsHandTheirEnvironmentToTheViewer()
    {
        var commands = new (ElumToolsCommand command, string[] picks)[]
        {
            (new CalculateBoundaryCommand(), ["3001"]), (new CalculateRoomCommand(), ["3002"]), (new CalculateSpaceCommand(), ["95001"]),
            (new CalculateFilledRegionCommand(), ["5001"]),
            (new CalculateBoundariesCommand(), ["3001", "5001"]), (new CalculateRoomsCommand(), ["3001", "3002"]), (new CalculateSpacesCommand(), ["95001"]),
            (new CalculateFilledRegionsCommand(), ["5001"]), (new CalculateAreaCommand(), ["95003"]), (new CalculateAreasCommand(), ["95003"]),
        };
        foreach (var (command, picks) in commands)
        {
            var doc = revit.Open();
            UIHost.Picks.Enqueue(picks);
            // Unanswered dialogs take their first link: enable volume computations, isolate each element.
            Assert.Equal(Result.Succeeded, Calculate(command));
            Assert.Empty(Errors);
            foreach (var task in picks.Select(p => TaskOf(doc.GetElement(new ElementId(long.Parse(p))))))
            {
                Assert.True(File.Exists(task.EnvironmentFilePath), command.GetType().Name);
                Assert.Equal(CalculationMode.Default.ToString(), task.CalcPointsLayerId);
            }
        }
    }

    [Fact]
    public void AnnualDaylightSimulationCommandCalculatesThePickedRoomForDaylighting()
    {
        var doc = revit.Open();
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new DaylightingModeCommand()));
        UIHost.Picks.Enqueue(["3001"]);
        Assert.Equal(Result.Succeeded, Calculate(new AnnualDaylightSimulationCommand()));
        Assert.Empty(Errors);
        Assert.Equal(CalculationMode.Daylighting.ToString(), TaskOf(doc.GetElement(new ElementId(3001L))).CalcPointsLayerId);
    }

    [Fact]
    public void BatchCalculationsCommandCalculatesAGroupPickedInTheModel()
    {
        revit.Open();
        var since = DateTime.UtcNow;
        UIHost.Picks.Enqueue(["3001", "3002"]);
        var picked = false;
        // The manager shows twice: once to select in the model, once to calculate the new group.
        void Idle(object sender, EventArgs e)
        {
            var manager = System.Windows.Forms.Application.OpenForms.OfType<BatchCalculationsManagerForm>().FirstOrDefault(f => f.Visible && f.CanFocus);
            if (manager is null || System.Windows.Forms.Application.OpenForms.OfType<EditGroupDialog>().Any()) return;
            Click(manager, picked ? "Calculate" : "Select in Model");
            picked = true;
        }
        System.Windows.Forms.Application.Idle += Idle;
        Result result;
        try
        {
            result = Calculate(new BatchCalculationsCommand(), form =>
            {
                if (form is not EditGroupDialog) return;
                RevitSession.Descendants(form).OfType<TextBox>().First().Text = "Offices";
                Click(form, "OK");
            });
        }
        finally { System.Windows.Forms.Application.Idle -= Idle; }
        Assert.Equal(Result.Succeeded, result);
        Assert.Empty(Errors);
        var task = Assert.Single(TasksSince(since, "Offices"));
        Assert.True(File.Exists(task.EnvironmentFilePath));
    }

    [Fact]
    public void CalculateSelectedElementsCommandExportsTheSelection()
    {
        var doc = revit.Open();
        var since = DateTime.UtcNow;
        var selection = revit.UIApp.ActiveUIDocument.Selection;
        typeof(Autodesk.Revit.UI.Selection.Selection).GetField("selected", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)!
            .SetValue(selection, new List<ElementId> { new(3001L), new(2001L), new(3101L) });
        Assert.Equal(Result.Succeeded, Calculate(new CalculateSelectedElementsCommand()));
        Assert.Empty(Errors);
        var task = Assert.Single(TasksSince(since, "Selected Elements"));
        var folder = Path.GetDirectoryName(task.EnvironmentFilePath)!;
        Assert.Single(Directory.GetFiles(folder, "LED Troffer*.ent"));
        Assert.Contains(File.ReadAllLines(task.EnvironmentFilePath), l => l.Contains(doc.GetElement(new ElementId(2001L)).UniqueId));
    }

    [Fact]
    public void CalculateViewCommandsExportTheirViews()
    {
        var doc = revit.Open();
        var since = DateTime.UtcNow;
        Assert.Equal(Result.Succeeded, Calculate(new CalculateActiveViewCommand()));
        Assert.Empty(Errors);
        Assert.Single(TasksSince(since, "{3D}"));

        since = DateTime.UtcNow;
        CalculateViewsForm.SelectedViewIdsSettings[doc] = [doc.ActiveView.UniqueId];
        Assert.Equal(Result.Succeeded, Calculate(new CalculateMultipleViewsCommand(), form => Click(form, "btnCalculate")));
        Assert.Empty(Errors);
        Assert.Single(TasksSince(since, "{3D}"));
    }

    [Fact]
    public void CalculateViewsSavesTheTickedViewsInTheGroupWhoseNameIsClicked()
    {
        var doc = revit.Open();
        RevitSession.Answering(form => form.Close(), () => doc.ElumToolsValidateDocument());
        var views = new FilteredElementCollector(doc).OfClass(typeof(View3D)).Cast<View3D>().OrderBy(v => v.Name).Select(ViewWrapper.Create).ToList();
        views[0].AddGroup("Lights");
        views[1].AddGroup("Task");
        int groupRows = 0;
        Assert.Equal(Result.Succeeded, Calculate(new CalculateMultipleViewsCommand(), form =>
        {
            DataGridView Grid(string name) => form.Controls.Find(name, true).Single().Controls.OfType<DataGridView>().Single();
            var (viewGrid, groupGrid) = (Grid("GridControlViews"), Grid("GridControlViewGroups"));
            // The user ticks the first two views in the check box column (it has no name); clicks the new-item row below the groups and presses Enter
            // to leave its editor and Enter again on that last row; then clicks the Task group's name, its Save button, and closes the form.
            ProjectJobsTests.Click(viewGrid, "", 0);
            ProjectJobsTests.Click(viewGrid, "", 1);
            ProjectJobsTests.Click(groupGrid, "ColumnGroupName", 2);
            ProjectJobsTests.Type(form, "", Keys.Enter);
            ProjectJobsTests.Type(form, "", Keys.Enter);
            System.Windows.Forms.Application.DoEvents();
            groupRows = groupGrid.RowCount;
            ProjectJobsTests.Click(groupGrid, "ColumnGroupName", 1);
            RevitSession.Descendants(groupGrid).OfType<Button>().OrderBy(b => b.Left).First().PerformClick();
            form.Close();
        }));
        Assert.Empty(Errors);
        Assert.Equal(views.Select((v, i) => i < 2), views.Select(v => v.Groups.Contains("Task")));
        Assert.Equal(3, groupRows); // Lights, Task and the new-item row: Enter there adds no empty group
    }

    [Fact]
    public void CreateDaylightingViewsCommandCreatesTheNamedViews()
    {
        var doc = revit.Open();
        Assert.Equal(Result.Succeeded, Calculate(new CreateDaylightingViewsCommand(), form =>
        {
            form.Controls.Find("txtInteriorViewName", true).Single().Text = "Inside";
            Click(form, "btnOk");
        }));
        Assert.Empty(Errors);
        Assert.Equal("Inside", revit.UIApp.ActiveUIDocument.ActiveView.Name);
        Assert.Contains(new FilteredElementCollector(doc).OfClass(typeof(View3D)), v => v.Name.EndsWith("Daylighting Exterior"));
    }

    [Fact]
    public void CalculationStatusCommandShowsTheTaskManagersStatus()
    {
        revit.Open();
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new CalculationStatusCommand()));
        var form = System.Windows.Forms.Application.OpenForms.OfType<CalculationStatusForm>().Single();
        Assert.Contains("ArrayOfCalculationTask", form.Controls.Find("txtCalcStatus", true).Single().Text);
        form.Close();
    }

    [Fact]
    public void ViewCalculationDependenciesCommandWritesTheCalculationsForExplorer()
    {
        revit.Open();
        var since = DateTime.UtcNow;
        // Explorer is Windows': here its start fails once the dump is written.
        Assert.Throws<System.ComponentModel.Win32Exception>(() => Calculate(new ViewCalculationDependenciesCommand(), form => Click(form, "Yes")));
        Assert.Contains(new DirectoryInfo(Path.GetTempPath()).GetFiles("*.txt"), f => f.LastWriteTimeUtc >= since && File.ReadAllText(f.FullName).Contains("ArrayOfCalculationInfo"));
    }

    [Fact]
    public void CustomExporterTestCommandReportsWhatTheViewShows()
    {
        revit.Open();
        var printed = new List<string>();
        UIHost.Print = printed.Add;
        try { Assert.Equal(Result.Succeeded, Calculate(new CustomExporterTestCommand())); }
        finally { UIHost.Print = Console.WriteLine; }
        Assert.Contains(printed, p => System.Text.RegularExpressions.Regex.IsMatch(p, "^  [1-9][0-9]* elements, [1-9][0-9]* surfaces"));
    }

    [Fact]
    public void PostCommandPostsRevitsFilledRegionCommand()
    {
        revit.Open();
        Assert.Equal(Result.Succeeded, Calculate(new PostCommand()));
        Assert.EndsWith(PostableCommand.FilledRegion.ToString(), revit.UIApp.Posted.Last().Name);
    }

    /// <summary>
    /// The viewer the job started, on the command line handed to it, as its Main runs it behind its licence check:
    /// the calculation viewer calculates on opening, and the user closes it once it shows the results; in another
    /// mode the user's steps run each tick.
    /// </summary>
    HeliosStandalone? Viewer(string[] started, string mode = "CalculationViewer", Action? steps = null)
    {
        const System.Reflection.BindingFlags hidden = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static;
        Assert.Contains("ProgramMode=" + mode, started);
        void Step(string name) => typeof(Valrefen.HeliosViewer.Globals).GetMethod(name, hidden)!.Invoke(null, null);
        var (arguments, culture, legacy) = (Environment.GetCommandLineArgs(), Thread.CurrentThread.CurrentUICulture, Valrefen.Graphics.OpenGL.CanvasOpenGL.LegacyOpenGL);
        HeliosStandalone? helios = null;
        using var user = new System.Windows.Forms.Timer { Interval = 100 };
        user.Tick += (sender, e) =>
        {
            helios = (HeliosStandalone?)typeof(Valrefen.HeliosViewer.Globals).GetField("Helios", hidden)!.GetValue(null);
            // An error the viewer shows is noted and closed.
            foreach (var error in System.Windows.Forms.Application.OpenForms.OfType<Valrefen.UI.ExceptionForm>().ToList())
            {
                Errors.Add(string.Join(" ", RevitSession.Descendants(error).Select(c => c.Text)));
                error.Close();
            }
            if (steps != null) steps();
            else if (helios?.Calculation.ControlState == CalculationControlState.Complete) System.Windows.Forms.Application.OpenForms.OfType<Valrefen.HeliosViewer.HeliosViewerForm>().SingleOrDefault()?.Close();
        };
        mono_runtime_set_main_args(started.Length, started);
        user.Start();
        try
        {
            // Main's steps, but for the licence check between InitializeSettings and InitializeHelios.
            foreach (var step in new[] { "HandleCommandLineArguments", "InitializeProductAndVersion", "LoadHeliosViewerSettings", "InitializeSettings", "InitializeHelios", "InitializeOpenGL", "RunProgram" }) Step(step);
        }
        finally
        {
            // Steps of a program of its own: this process's command line, culture and drawing path stay the add-in's.
            mono_runtime_set_main_args(arguments.Length, arguments);
            Thread.CurrentThread.CurrentUICulture = culture;
            Valrefen.Graphics.OpenGL.CanvasOpenGL.LegacyOpenGL = legacy;
        }
        return helios;
    }

    [Fact]
    public void RoomCalculationBringsItsCalcPointResultsBackViewRenderingReopensThemAndAMovedLuminaireResetsThem()
    {
        var doc = revit.Open();
        UIHost.Picks.Enqueue(["3001"]);
        // The user ticks every metric before OK.
        Assert.Equal(Result.Succeeded, Calculate(new AddCalcPointsRoomCommand(), form =>
        {
            var editor = RevitSession.Descendants(form).OfType<Valrefen.UI.CalcPointsMetricEditor>().Single();
            foreach (var check in RevitSession.Descendants(editor).OfType<CheckBox>().Where(c => Enum.IsDefined(typeof(Valrefen.Core.CalcPoints.Metric), c.Text))) check.Checked = true;
            Click(form, "btnOK");
        }));
        var points = Assert.Single(doc.GetCalcPointsDefinitions());
        UIHost.Picks.Enqueue(["3001"]);
        Assert.Equal(Result.Succeeded, Calculate(new CalculateRoomCommand()));
        Assert.Empty(Errors);
        var task = TaskOf(doc.GetElement(new ElementId(3001L)));
        // The viewer is handed the room's points beside the environment.
        var handed = new ValrefenDataContractSerializer<Valrefen.Core.CalcPoints.DefinitionGroup>()
            .LoadFile(Path.Combine(Path.GetDirectoryName(task.EnvironmentFilePath)!, HeliosStandalone.CalcPointsDefinitionsFileName), null).DataObject;
        Assert.Equal(points.CalcPointsDefinition.Id, Assert.Single(handed.Definitions).Id);

        Viewer(Assert.Single(RevitSession.ViewerStarts));
        Assert.Empty(Errors);

        // Revit's idle time lets the add-in pick up the completed task and its calc point results.
        var manager = new CalculationManager(doc);
        for (var tries = 0; tries < 50 && manager.FindCalculationInfo(task.CalculationId) is null; tries++)
        {
            revit.UIControlled.RaiseIdling(revit.UIApp);
            Thread.Sleep(100);
        }
        Assert.NotNull(manager.FindCalculationInfo(task.CalculationId)?.RadiositySolutionFileInfo);
        var calculated = Assert.Single(doc.GetCalcPointsDefinitions());
        Assert.Contains(task.CalculationId, calculated.CalcPointsResults.Results.Select(r => r.CalculationId));
        // Each ticked metric that the default mode calculates comes back finite and draws in View Results.
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ViewCalculationResultsCommand()));
        foreach (var command in new ChangeMetricCommand[] { new ChangeMetricExitanceCommand(), new ChangeMetricLuminanceDiffuseCommand(), new ChangeMetricCylindricalIlluminanceCommand() })
        {
            Assert.All(calculated.CalcPointsResults.Results.Where(r => r.Metric == command.Metric).SelectMany(r => r.Values).DefaultIfEmpty(double.NaN), v => Assert.False(double.IsNaN(v) || double.IsInfinity(v), command.Metric.ToString()));
            var shown = doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(doc.ActiveView, calculated).Primitives.ToList();
            Assert.Equal(Result.Succeeded, revit.RunBehindLicence(command));
            Assert.NotEqual(shown, doc.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(doc.ActiveView, calculated).Primitives);
        }

        // Saved and opened again, the project keeps its calculation: View Rendering hands the stored rendering to a viewer,
        // which opens it with its site and results.
        doc.SaveAs(Path.GetFullPath("calculated.model.json"), new SaveAsOptions { OverwriteExistingFile = true });
        doc.Close(false);
        doc = revit.UIApp.Application.OpenDocumentFile("calculated.model.json");
        revit.UIApp.ActiveUIDocument = new UIDocument(doc) { App = revit.UIApp };
        // Opened where the calculation's temporary files are gone, the viewer still gets its calc point results.
        var stored = doc.GetElement(new CalculationManager(doc).FindCalculationInfo(task.CalculationId)!.CalculationPointsFileInfo.Id).GetCalculationPointsFile();
        foreach (var file in Directory.GetFiles(Path.GetDirectoryName(stored)!, "CalcPoints*.pts")) File.Delete(file);
        UIHost.Picks.Enqueue(["3001"]);
        Assert.Equal(Result.Succeeded, Calculate(new ViewRenderingCommand()));
        var viewed = Viewer(Assert.Single(RevitSession.ViewerStarts));
        Assert.Empty(Errors);
        Assert.NotNull(viewed?.Daylighting.Site);
        Assert.Contains(task.CalculationId, viewed!.CalcPointsResults.Results.Select(r => r.CalculationId));

        // Moving the room's luminaire afterwards resets the results (the dialog's default answer).
        using (var transaction = new Transaction(doc, "Move"))
        {
            transaction.Start();
            ElementTransformUtils.MoveElement(doc, new ElementId(3101L), new XYZ(1, 0, 0));
            transaction.Commit();
        }
        Assert.Null(Assert.Single(doc.GetCalcPointsDefinitions()).CalcPointsResults);
    }

    [Fact]
    public void LayoutAssistantCommandHandsTheLayoutTaskToTheViewer()
    {
        // From the sample's default view, which shows the document's last phase, as every model view does.
        var doc = revit.Open();
        UIHost.Picks.Enqueue(["3001"]);
        Assert.Equal(Result.Succeeded, Calculate(new AddCalcPointsRoomCommand(), form => Click(form, "btnOK")));
        var since = DateTime.UtcNow;
        // The selection form closes for each pick and opens again with what was picked.
        UIHost.Picks.Enqueue(["3001"]);
        UIHost.Picks.Enqueue(["3101"]);
        var buttons = new Queue<string>(["btnSelectBoundary", "btnSelectLuminaire", "btnOK"]);
        var checkBoxes = new List<string>();
        Assert.Equal(Result.Succeeded, Calculate(new LayoutAssistantCommand(), form =>
        {
            if (form is not LayoutAssistantSelectionForm) return;
            // Its read-only boxes (grid size, rotation) show their labels plainly, with no check box to tick.
            checkBoxes.AddRange(RevitSession.Descendants(form).OfType<Valrefen.UI.ValrefenNumericTextbox>().Where(b => b.ReadOnly).SelectMany(b => b.Controls.OfType<CheckBox>()).Where(c => c.Visible).Select(c => c.Text));
            Click(form, buttons.Dequeue());
        }));
        Assert.Empty(Errors);
        Assert.Empty(buttons);
        Assert.Empty(checkBoxes);
        var task = Assert.Single(TasksSince(since, "101 Office"));
        Assert.Equal(CalculationTaskMode.LayoutAssistant, task.Mode);
        // The job names the picked luminaire as the one to lay out, with its footprint (its type's 2 x 4 box) where it stands, and the view's phase.
        var job = File.ReadAllText(Path.ChangeExtension(task.EnvironmentFilePath, ".layoutassistant"));
        Assert.Contains(doc.GetElement(new ElementId(3101L)).UniqueId, job);
        Assert.Contains(doc.GetElement(new ElementId(1003L)).UniqueId, job);
        var footprint = new ValrefenDataContractSerializer<LuminaireLayoutAssistant>().LoadFile(Path.ChangeExtension(task.EnvironmentFilePath, ".layoutassistant"))!.DataObject.LayoutSettings.ItemShape.BoundingBox;
        Assert.Equal([5.67, 5.5, 7.67, 9.5], new[] { footprint.Minimum.X, footprint.Minimum.Y, footprint.Maximum.X, footprint.Maximum.Y }.Select(v => Math.Round(v, 2)));

        // In the viewer the job started, the user types target luminaire counts, reads the best estimated layout's
        // (nine's row of nine loses the place over the panel of another type at the room's centre) and OKs the last,
        // confirming that it is not calculated.
        var laidOut = new List<double>();
        Valrefen.UI.ValrefenNumericTextbox Box(Form form, string name) => RevitSession.Descendants(form).OfType<Valrefen.UI.ValrefenNumericTextbox>().Single(c => c.Name == name);
        Viewer(Assert.Single(RevitSession.ViewerStarts), "LayoutAssistant", () =>
        {
            var confirm = System.Windows.Forms.Application.OpenForms.OfType<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm");
            if (confirm != null) Click(confirm, "OK");
            var form = System.Windows.Forms.Application.OpenForms.OfType<Valrefen.HeliosViewer.HeliosLayoutAssistantForm>().SingleOrDefault();
            if (form is not { Enabled: true } || laidOut.Any() || !(bool)form.GetType().GetField("Initialized", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)!.GetValue(form)) return;
            foreach (var count in new[] { 9, 4 })
            {
                Box(form, "txtDesiredLuminaireCount").Value = count;
                laidOut.Add(Box(form, "txtEstimatedLuminaireCount0").Value);
            }
            // Posted, so that a later tick answers the confirmation that OK shows.
            form.BeginInvoke(new Action(() => Click(form, "btnOK")));
        });
        Assert.Empty(Errors);
        Assert.Equal([8, 4], laidOut);

        // Revit's idle time lets the add-in place the layout: four troffers, none over the panel of another type between them.
        List<BoundingBoxXYZ> Troffers() => new FilteredElementCollector(doc).OfClass(typeof(FamilyInstance)).Cast<FamilyInstance>().Where(i => i.Symbol.Id.Value == 1202L).Select(i => i.get_BoundingBox(null)).ToList();
        for (var tries = 0; tries < 50 && Troffers().Count != 4; tries++)
        {
            revit.UIControlled.RaiseIdling(revit.UIApp);
            Thread.Sleep(100);
        }
        var other = doc.GetElement(new ElementId(3103L)).get_BoundingBox(null);
        Assert.Equal(4, Troffers().Count);
        Assert.All(Troffers(), t => Assert.True(t.Max.X <= other.Min.X || t.Min.X >= other.Max.X || t.Max.Y <= other.Min.Y || t.Min.Y >= other.Max.Y));
    }
}
