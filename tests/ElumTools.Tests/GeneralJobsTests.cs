/*
 * Runs the add-in's general commands in the shared Revit session and checks the forms each one
 * shows, the Result it returns and the state it leaves behind. Shown is the common path:
 * RevitSession.Answering intercepts every form a command opens, the optional answer callback acts
 * on it, and then the form's whole text tree is recorded and the form is closed. Choices for Revit
 * task dialogs are queued on UIHost.Answers before a run. Tests that change saved settings put
 * them back in a finally block, because the session and its settings stay alive across the "Revit"
 * collection.
 */
using System.ComponentModel;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Graphics.OpenGL;
using Valrefen.Revit;
using Xunit;
using Form = System.Windows.Forms.Form;

namespace ElumTools.Tests;

/// <summary>
/// The general jobs: about, licence, update and help links, newsreel, settings, the test tab's
/// toggles and error dialogs, and the base command's first-use question.
/// </summary>
[Collection("Revit")]
public class GeneralJobsTests(RevitSession revit)
{
    /// <summary>
    /// Searches the whole control tree, not only direct children. Single throws on zero or several
    /// matches, so a renamed or duplicated control fails at the lookup.
    /// </summary>
    static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

    /// <summary>
    /// Collects text depth first, each control's text followed by a newline. A form "About" holding
    /// one label "v1" gives "About\n" + "v1\n" = "About\nv1\n", so Contains can find a label
    /// anywhere in the form.
    /// </summary>
    static string Texts(Control control) => control.Text + "\n" + string.Join("\n", control.Controls.Cast<Control>().Select(Texts));

    /// <summary>Runs the command and returns the texts of the forms it showed, each closed as a user would.</summary>
    List<string> Shown(IExternalCommand command, out Result result, Action<Form>? answer = null)
    {
        var texts = new List<string>();
        // A lambda cannot capture an out parameter, so the run's result goes through this local
        // and is copied to result after Answering returns.
        var run = Result.Failed;
        // The answer callback runs before the text is captured, so the recorded text includes
        // whatever the callback typed or caused. Closing the form afterwards lets the command's
        // run go on.
        RevitSession.Answering(form => { answer?.Invoke(form); texts.Add(Texts(form)); form.Close(); }, () => run = revit.Run(command));
        result = run;
        return texts;
    }

    [Fact]
    public void AboutBoxShowsTheProduct()
    {
        var forms = Shown(new AboutElumToolsCommand(), out var result);
        Assert.Equal(Result.Cancelled, result);
        Assert.Contains(ApplicationData.ProductFullName, Assert.Single(forms));
    }

    [Fact]
    public void ActivationSendsTheKeyAndShowsTheRefusal()
    {
        // Only one form is recorded, so the refusal has to appear in the activation form itself
        // after the click.
        var forms = Shown(new ActivateLicenseCommand(), out var result, form =>
        {
            Find<TextBox>(form, "txtKey").Text = "TEST-KEY";
            Find<Button>(form, "btnActivate").PerformClick();
        });
        Assert.Equal(Result.Cancelled, result);
        Assert.Contains("refused", Assert.Single(forms));
        Assert.False(ApplicationData.License.IsActive);
    }

    [Fact]
    public void MultiUserCheckOutIsRefusedAndCheckInHasNothingToReturn()
    {
        Assert.Contains("refused", Assert.Single(Shown(new ConnectedLicenseActivateCommand(), out var result)));
        Assert.Equal(Result.Cancelled, result);
        // Check-in shows no form at all, because nothing was checked out.
        Assert.Empty(Shown(new ConnectedLicenseDeactivateCommand(), out result));
        Assert.Equal(Result.Cancelled, result);
        Assert.False(ApplicationData.License.IsCheckedOut);
    }

    [Fact]
    public void LicenceManagerShowsTheLicenceThenChecksForUpdates()
    {
        Assert.Contains(ApplicationData.License.ProductNameFullVersion, Assert.Single(Shown(new LicenseManagerCommand(), out var result)));
        Assert.Equal(Result.Cancelled, result);
        Assert.False(ApplicationData.License.UpdateRequired);
    }

    [Fact]
    public void LicenceStatusShowsTheLicenceAsJson()
    {
        // The escaped quotes match a JSON property name.
        var status = Assert.Single(Shown(new LicenseStatusCommand(), out var result));
        Assert.Equal(Result.Cancelled, result);
        Assert.Contains("License Status", status);
        Assert.Contains("\"LicensedProduct\"", status);
    }

    [Fact]
    public void UpdateAndPatchHandTheUpdatesPageToTheShell()
    {
        // Mono's shell can't open a web address, so the hand-off ends in Process.Start's error.
        foreach (var command in new ElumToolsCommand[] { new UpdateAvailableCommand(), new PatchAvailableCommand() })
            Assert.Contains("LaunchCheckForUpdatesWebPage", Assert.Throws<Win32Exception>(() => revit.Run(command)).StackTrace);
    }

    [Fact]
    public void LinksAndNewsreelHandTheirAddressToTheBrowser()
    {
        // The browser can't be started here: the failure is logged and shown with the address.
        var links = new Dictionary<ElumToolsCommand, string>
        {
            [new TrainingCommand()] = "https://www.maker.example/ElumTools/Training",
            [new HelpStoreLinkCommand()] = "https://www.vendor.example/Store",
            [new HelpSupportLinkCommand()] = "https://www.vendor.example/Support",
            [new HelpSupportRequestCommand()] = $"https://www.vendor.example/SupportRequest?&Product=ElumTools&Version={ApplicationData.AssemblyFileVersion}&InstallID=",
            [new NewsreelCommand()] = "https://www.vendor.example/Newsreel?InstallID=",
        };
        // Each command runs on its own. The expected support-request and newsreel addresses end at
        // "InstallID=", so Contains passes whatever ID follows.
        foreach (var link in links)
        {
            // The message has two spaces after the colon, and the match is exact.
            Assert.Contains("Could not open:  " + link.Value, Assert.Single(Shown(link.Key, out var result)));
            Assert.Equal(Result.Cancelled, result);
        }
    }

    [Fact]
    public void HelpHandsTheProductTopicToTheHelpViewer()
    {
        // Online (wininet.dll, stubs/WinINet: an interface up besides loopback), the topic's web address goes
        // to WinForms' Help, whose viewer can't be started here: Mono shows the failure with the address.
        // Offline, the local help file goes there, and Mono shows nothing.
        var messages = new List<string>();
        // Only message-box text is collected here, so messages stays empty when no message box
        // appears.
        Shown(new HelpCommand(), out var result, form => messages.Add(RevitSession.MessageBoxText(form)));
        Assert.Equal(Result.Cancelled, result);
        // The expectation depends on the machine's real connectivity. Online, the address is the
        // help URL with the topic id's integer value as its fragment.
        if (Valrefen.Utilities.ValrefenWeb.InternetIsConnected())
            Assert.Contains($"{ApplicationData.HelpWebUrl}#{(int)ElumToolsHelpId.HelpElumToolsProductInfo}", Assert.Single(messages));
        else
            Assert.Empty(messages);
    }

    [Fact]
    public void SettingsSavedOnOkAreApplied()
    {
        // Both values are read before any change, so the finally block can restore them. The modes
        // come from a fresh Load, which is what the assertions below also read.
        var legacy = ApplicationData.Settings.LegacyOpenGL;
        var modes = ApplicationData.SettingsProvider.Load().Calculation.SpatialElements.BooleanMode;
        revit.Open();
        try
        {
            Shown(new ApplicationSettingsCommand(), out var result, form =>
            {
                // One callback answers both forms. Pressing "…" below opens the Boolean-mode form
                // while the settings form is still up. The return keeps the settings-form steps
                // from running against that nested form.
                if (form is BooleanModeSettingsForm modesForm)
                {
                    // The user goes down to Areas by keys, Right to its mode, F2, Down (None to ClipAndReconstructMesh) and Enter: the form's first editor opens by the keyboard.
                    var categories = modesForm.Controls.Find("grdCategories", true).Single().Controls.OfType<DataGridView>().Single();
                    // Finds the index of the single row whose displayed name matches. It throws if
                    // there is none or there are duplicates.
                    int Row(string name) => categories.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells["colCategoryName"].FormattedValue == name).Index;
                    // Starting from the first row, one Down per row index reaches Areas; an index
                    // of 2 gives two Downs before Right, F2, Down and Enter.
                    foreach (var key in Enumerable.Repeat(Keys.Down, Row("Areas")).Concat([Keys.Right, Keys.F2, Keys.Down, Keys.Enter]))
                        ProjectJobsTests.Type(modesForm, "", key);
                    // Then clicks the Rooms mode twice (the first click selects the row, the second opens its editor), presses Down (None to ClipAndReconstructMesh) and OK.
                    ProjectJobsTests.Click(categories, "colCategoryMode", Row("Rooms"));
                    ProjectJobsTests.Click(categories, "colCategoryMode", Row("Rooms"));
                    ProjectJobsTests.Type(modesForm, "", Keys.Down);
                    // Focus moves to OK before the click, as a real click would, so the grid's
                    // open editor loses focus first.
                    Find<Button>(modesForm, "btnOk").Select();
                    Find<Button>(modesForm, "btnOk").PerformClick();
                    return;
                }
                // The user selects the Boolean Mode row under Rooms/Spaces and presses its "…" button.
                var grid = Find<PropertyGrid>(form, "prpCalculation");
                // Walks up to the root item, because property-grid items can only be reached by
                // label from a parent.
                var root = grid.SelectedGridItem;
                while (root.Parent != null) root = root.Parent;
                grid.SelectedGridItem = root.GridItems["SpatialElements"].GridItems["BooleanMode"];
                // Only the selected row shows its button, so the one visible button is that row's
                // "…".
                RevitSession.Descendants(grid).OfType<Button>().Single(b => b.Visible).PerformClick();
                Find<TabControl>(form, "tabSettings").SelectedTab = Find<TabPage>(form, "tabMiscellaneous");
                var check = Find<CheckBox>(form, "chkLegacyOpenGL");
                check.Select();
                // Flips the setting, so the test works whichever value it started from.
                check.Checked = !legacy;
                Find<Button>(form, "btnOK").Select();
                Find<Button>(form, "btnOK").PerformClick();
            });
            Assert.Equal(Result.Succeeded, result);
            // Checks that the change reaches both the running canvas and the saved file.
            Assert.Equal(!legacy, CanvasOpenGL.LegacyOpenGL);
            Assert.Equal(!legacy, ApplicationData.SettingsProvider.Load().LegacyOpenGL);
            Assert.Contains(BuiltInCategory.OST_Areas, ApplicationData.SettingsProvider.Load().Calculation.SpatialElements.BooleanMode.ClipAndReconstructMesh);
            Assert.Contains(BuiltInCategory.OST_Rooms, ApplicationData.SettingsProvider.Load().Calculation.SpatialElements.BooleanMode.ClipAndReconstructMesh);
            // Walls is not touched by the edits and should still be in RemoveSlivers afterwards.
            Assert.Contains(BuiltInCategory.OST_Walls, ApplicationData.SettingsProvider.Load().Calculation.SpatialElements.BooleanMode.RemoveSlivers);
        }
        finally
        {
            // Restores memory first and then saves, so later tests in the session load the earlier
            // settings.
            ApplicationData.Settings.Calculation.SpatialElements.BooleanMode = modes;
            ApplicationData.Settings.LegacyOpenGL = CanvasOpenGL.LegacyOpenGL = legacy;
            ApplicationData.SettingsProvider.Save(ApplicationData.Settings);
        }
    }

    [Fact]
    public void ThrowErrorShowsBothErrorDialogs()
    {
        // Closing each error dialog only logs; asking for its details shows the report.
        Assert.Empty(Shown(new ThrowErrorCommand(), out var result));
        Assert.Equal(Result.Cancelled, result);
        // One queued answer per error dialog. CommandLink2 asks for details, so each dialog leads
        // to a report form, in the order checked below.
        UIHost.Answers.Enqueue(TaskDialogResult.CommandLink2);
        UIHost.Answers.Enqueue(TaskDialogResult.CommandLink2);
        var forms = Shown(new ThrowErrorCommand(), out result);
        Assert.Equal(Result.Cancelled, result);
        Assert.Collection(forms, f => Assert.Contains("Test file access exception", f), f => Assert.Contains("This is a test exception.", f));
    }

    [Fact]
    public void ProfilerTogglesAndReportsWhenTurnedOff()
    {
        // The first toggle switches the profiler on without showing a form; the second switches it
        // off and shows the results.
        Assert.Empty(Shown(new ToggleProfilerCommand(), out _));
        Assert.True(ValrefenProfiler.Profiler.Enabled);
        Assert.Contains("ValrefenProfiler Results", Assert.Single(Shown(new ToggleProfilerCommand(), out _)));
        Assert.False(ValrefenProfiler.Profiler.Enabled);
    }

    [Fact]
    public void CalcPointsSubcategoryVisibilityToggles()
    {
        var doc = revit.Open();
        // Both get_Item calls look up by built-in category and by subcategory name.
        var points = doc.Settings.Categories.get_Item(BuiltInCategory.OST_GenericModel).SubCategories.get_Item("ElumTools Calculation Points");
        Assert.Empty(Shown(new ToggleCalcPointsFamilyVisibilityCommand(), out var result));
        Assert.Equal(Result.Succeeded, result);
        Assert.True(doc.ActiveView.GetCategoryHidden(points.Id));
    }

    [Fact]
    public void FirstUseAsksOnceAboutUsageReports()
    {
        // Clearing the flag makes the next command ask the usage-report question.
        ApplicationData.ExceptionSettings.AutomaticallyReportExceptionsInitialized = false;
        UIHost.Answers.Enqueue(TaskDialogResult.CommandLink2);
        revit.Run(new ConnectedLicenseDeactivateCommand());
        // This answer is queued for a second question that should never come. Assert.Single shows
        // it was left unused.
        UIHost.Answers.Enqueue(TaskDialogResult.CommandLink1);
        revit.Run(new ConnectedLicenseDeactivateCommand());
        Assert.Single(UIHost.Answers);
        UIHost.Answers.Clear();
        var saved = ApplicationData.ExceptionSettingsProvider.Load();
        Assert.True(saved.AutomaticallyReportExceptionsInitialized);
        // The saved settings show the CommandLink2 answer recorded as declining automatic reports.
        Assert.False(saved.AutomaticallyReportExceptions);
    }
}
