/*
 * Raises Revit's application and document events and makes model changes inside transactions, then
 * checks what the add-in's handlers, updaters and project commands did in response.
 * OpenInitialized and Change are used by every class here. OpenInitialized opens the sample and
 * requires validation to succeed. Change wraps one edit in its own committed transaction, which is
 * when the updaters and DocumentChanged handlers react. Listening runs an action while the
 * viewer's HTTP listener is up and waits briefly for what it hears. Ribbon reads the application's
 * private static ribbon fields by reflection. Tests that set static flags such as
 * CommandWaitingForRegion or UpdateInterval restore them, because later tests share the same
 * session.
 */
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.HeliosViewer;
using Valrefen.Revit;
using Xunit;
using View = Autodesk.Revit.DB.View;

namespace ElumTools.Tests;

/// <summary>The add-in's handlers of Revit's events and the document updaters, as Revit raises and triggers them.</summary>
[Collection("Revit")]
public class HandlerJobsTests(RevitSession revit)
{
    /// <summary>
    /// GetField returns null for a renamed or public field, and the null-forgiving access then
    /// throws. A field of another type fails the cast.
    /// </summary>
    static T Ribbon<T>(string name) => (T)typeof(ElumToolsApplication).GetField(name, BindingFlags.NonPublic | BindingFlags.Static)!.GetValue(null);

    internal static Document OpenInitialized(RevitSession revit)
    {
        var doc = revit.Open();
        // Requires Success, because the handlers and updaters under test act only on a validated
        // document.
        Assert.Equal(RevitExtensions.ElumToolsDocumentValidation.Success, doc.ElumToolsValidateDocument());
        return doc;
    }

    internal static void Change(Document doc, Action change)
    {
        // If change throws, Commit is skipped and the transaction is disposed uncommitted at the
        // end of the method.
        using var transaction = new Transaction(doc, "Change");
        transaction.Start();
        change();
        transaction.Commit();
    }

    /// <summary>The viewer's listener on this machine, collecting the projects it hears of as "Opened:id" and "Closed:id".</summary>
    static List<string> Listening(Action run)
    {
        var heard = new List<string>();
        var listener = new ModelChangeHttpListener();
        // The listener's events may run on threads other than the test's, so every write to heard
        // takes its lock.
        listener.ProjectOpened += (s, e) => { lock (heard) heard.Add("Opened:" + e.DocumentId); };
        listener.ProjectClosed += (s, e) => { lock (heard) heard.Add("Closed:" + e.DocumentId); };
        listener.StartListening("Sample");
        try
        {
            run();
            // Polls up to 100 × 100 ms = 10 s and stops at the first message heard. A message
            // arriving later than that is not waited for.
            for (int i = 0; i < 100 && heard.Count == 0; i++) Thread.Sleep(100);
        }
        finally { listener.StopListening(); }
        return heard;
    }

    [Fact]
    public void IdlingHandsOnACompletedCalculationTask()
    {
        // With no active document, an idle pass does nothing.
        revit.UIControlled.RaiseIdling(new UIApplication(revit.UIApp.Application));
        revit.Open();
        var manager = ElumToolsCalculationManager.TaskManager;
        var folder = ApplicationData.FileSystem.UserLocalTemporaryCalculationTasksFolder.FullName;
        var task = new CalculationTask("handlers-92001", "layer", "Sample", Path.Combine(folder, "handlers.env"), folder);
        manager.AddTask(task);
        // The task is ended before it is saved, so the stored task reads as complete.
        task.End(true);
        // The task file name is built from "handlers" and the calculation id. The test expects the
        // idle hand-off to delete it.
        var file = Path.Combine(folder, "handlers.handlers-92001.task");
        new ValrefenDataContractSerializer<CalculationTask>().SaveFile(new Version(1, 0, 0, 0), task, file);
        var completed = new List<string>();
        void Completed(CalculationTask t) => completed.Add(t.CalculationId);
        manager.TaskCompleted += Completed;
        // An interval of 0 lets this single idle pass check the tasks at once. The finally block
        // puts back 2000 and removes the handler.
        manager.UpdateInterval = 0;
        try { revit.UIControlled.RaiseIdling(revit.UIApp); }
        finally { manager.TaskCompleted -= Completed; manager.UpdateInterval = 2000; }

        Assert.Equal(["handlers-92001"], completed);
        Assert.False(File.Exists(file));
        Assert.Same(revit.UIApp, ElumToolsCalculationManager.UIApp);
    }

    /// <summary>As after AddCalcPointsProjectedCommand posted Revit's region command: idle passes count down, and the region drawn on the last one is caught.</summary>
    [Fact]
    public void DocumentChangedCatchesTheRegionDrawnWhileIdlingCountsDown()
    {
        var doc = OpenInitialized(revit);
        // Two idle passes remain. The first counts down to 1, and the move made with one pass left
        // is caught as the newest region. The finally block resets the count to 0 so later idling
        // waits for nothing.
        ElumToolsApplication.CommandWaitingForRegion = 2;
        try
        {
            revit.UIControlled.RaiseIdling(revit.UIApp);
            Assert.Equal(1, ElumToolsApplication.CommandWaitingForRegion);
            Change(doc, () => ElementTransformUtils.MoveElement(doc, new ElementId(5001L), new XYZ(1, 0, 0)));
        }
        finally { ElumToolsApplication.CommandWaitingForRegion = 0; }
        Assert.Equal(5001L, Assert.Single(ElumToolsApplication.NewestRegions).Id.Value);
    }

    /// <summary>A region is drawn and its points form shown; then the user starts again and cancels the drawing: no form comes back.</summary>
    [Fact]
    public void ACancelledRegionDrawingProjectsNoEarlierRegion()
    {
        var doc = OpenInitialized(revit);
        var shown = new List<string>();
        // Records each shown form's type name and closes it, so the idle pass can finish.
        void Idle() => RevitSession.Answering(form => { shown.Add(form.GetType().Name); form.Close(); }, () => revit.UIControlled.RaiseIdling(revit.UIApp));
        ElumToolsApplication.CommandWaitingForRegion = 2;
        Idle();
        Change(doc, () => ElementTransformUtils.MoveElement(doc, new ElementId(5001L), new XYZ(1, 0, 0)));
        // The second pass follows the region change, so the projected calc-points form appears.
        Idle();
        Assert.Equal(["ProjectedCalcPointsForm"], shown);
        // A second drawing is started, but two passes go by with no change. No form appears, so
        // the earlier region is not used again.
        ElumToolsApplication.CommandWaitingForRegion = 2;
        Idle();
        Idle();
        Assert.Equal(["ProjectedCalcPointsForm"], shown);
    }

    [Fact]
    public void DocumentCreatedShowsTheInitializeButton()
    {
        revit.Open();
        // Refreshing with no document hides the button, so its becoming visible can only come from
        // the DocumentCreated handler.
        ElumToolsApplication.RefreshUI(null);
        Assert.False(ElumToolsApplication.InitializeProjectButton.Visible);
        var created = revit.UIApp.Application.NewProjectDocument("sample.model.json");
        try { Assert.True(ElumToolsApplication.InitializeProjectButton.Visible); }
        finally { created.Close(false); }
    }

    /// <summary>The project is saved with calc points on the office room; reopened, it keeps their link and its luminaires' parameters.</summary>
    [Fact]
    public void DocumentOpenedNotifiesTheViewerAndUpgradesAnInitializedProject()
    {
        var doc = OpenInitialized(revit);
        // Stores a project version of 1.0, so reopening finds an older version to upgrade. The
        // check below expects the add-in assembly's version afterwards.
        Change(doc, () => doc.ProjectInformationElumTools().ProjectVersion(new ElumToolsVersionInfo { Versions = { new() { Version = new Version(1, 0), TimeStampUtc = DateTime.UtcNow } } }));
        // The queued pick selects element 3001 as the room, and the callback accepts the
        // calc-points form.
        UIHost.Picks.Enqueue(["3001"]);
        RevitSession.Answering(form => (form as CalcPointsForm)?.AcceptButton.PerformClick(), () => revit.RunBehindLicence(new AddCalcPointsRoomCommand()));
        doc.SaveAs(Path.GetFullPath("handlers-opened.model.json"), new SaveAsOptions { OverwriteExistingFile = true });
        // Closed before reopening, so the open goes through DocumentOpened with the listener
        // running.
        doc.Close(false);

        // Assigned inside the lambda that Listening runs.
        Document opened = null;
        var heard = Listening(() => opened = revit.UIApp.Application.OpenDocumentFile("handlers-opened.model.json"));
        try
        {
            Assert.Contains("Opened:" + opened.ElumToolsInfo().ElumToolsDocumentNameId, heard);
            Assert.Equal(typeof(ElumToolsApplication).Assembly.GetName().Version, opened.ElumToolsVersion());
            Assert.NotNull(opened.ProjectInformation.get_CalculationSets());
            // Exactly one definition with exactly one associated element, the office room.
            Assert.Equal(3001L, Assert.Single(Assert.Single(opened.GetCalcPointsDefinitions()).AssociatedElements).Element.Id.Value);
            // Makes the reopened document active, so the command below runs against it.
            revit.UIApp.ActiveUIDocument = new UIDocument(opened) { App = revit.UIApp };
            var shown = new List<Form>();
            RevitSession.Answering(form => { shown.Add(form); form.Close(); }, () => revit.RunBehindLicence(new LuminaireManagerCommand()));
            Assert.IsType<LuminaireManagerForm>(Assert.Single(shown));
        }
        finally { opened.Close(false); }
    }

    [Fact]
    public void DocumentClosingNotifiesTheViewerAndForgetsTheDocument()
    {
        var doc = OpenInitialized(revit);
        // The id is read before closing, because closing forgets the document's info.
        var id = doc.ElumToolsInfo().ElumToolsDocumentNameId;
        var heard = Listening(() => doc.Close(false));
        Assert.Contains("Closed:" + id, heard);
        Assert.False(ElumToolsDocumentInfo.Exists(doc));
    }

    [Fact]
    public void DocumentSavedAsForgetsTheDocumentsInfo()
    {
        var doc = OpenInitialized(revit);
        Assert.True(ElumToolsDocumentInfo.Exists(doc));
        doc.SaveAs(Path.GetFullPath("handlers-saved.model.json"), new SaveAsOptions { OverwriteExistingFile = true });
        Assert.False(ElumToolsDocumentInfo.Exists(doc));
    }

    [Fact]
    public void ViewActivatedShowsTheNewViewsMode()
    {
        var doc = OpenInitialized(revit);
        var plan = (View)doc.GetElement(new ElementId(4002L));
        // The mode is set on a view that is not active, so the ribbon text should not change until
        // the view is activated.
        Change(doc, () => plan.SetCalculationMode(CalculationMode.Emergency));
        Assert.DoesNotContain("Emergency", Ribbon<PulldownButton>("ModeButton").ItemText);
        revit.UIApp.ActiveUIDocument.ActiveView = plan;
        Assert.Contains("Emergency", Ribbon<PulldownButton>("ModeButton").ItemText);
    }

    [Fact]
    public void RefreshUIShowsTheDaylightingPanelOnlyInDaylightingMode()
    {
        var doc = OpenInitialized(revit);
        // RefreshUI is called directly after each mode change, so the checks read the panel state
        // for that mode.
        Change(doc, () => doc.ActiveView.SetCalculationMode(CalculationMode.Daylighting));
        ElumToolsApplication.RefreshUI(doc, revit.UIApp.ActiveUIDocument);
        Assert.True(Ribbon<RibbonPanel>("DaylightingPanel").Visible);
        Assert.False(Ribbon<PulldownButton>("LightComponentButton").Visible);
        Assert.False(ElumToolsApplication.InitializeProjectButton.Visible);

        Change(doc, () => doc.ActiveView.SetCalculationMode(CalculationMode.Default));
        ElumToolsApplication.RefreshUI(doc, revit.UIApp.ActiveUIDocument);
        Assert.False(Ribbon<RibbonPanel>("DaylightingPanel").Visible);
        Assert.True(Ribbon<PulldownButton>("LightComponentButton").Visible);
    }
}

/// <summary>The four updaters that validation registers in each document, triggered by the changes they watch.</summary>
[Collection("Revit")]
public class UpdaterJobsTests(RevitSession revit)
{
    /// <summary>A calculation of the office room, as CalculationManager stores one.</summary>
    static void AddOfficeCalculation(Document doc) => HandlerJobsTests.Change(doc, () =>
    {
        // The calculation points at the office room by its UniqueId, and the set points at the
        // calculation by its Id. The updater tests below break one of these links.
        var office = doc.GetElement(new ElementId(3001L));
        DataStorage.Create(doc).CalculationInfo = new CalculationInfo { Id = "handlers-calc", Name = "Office", Mode = CalculationMode.Default, DependencyInfo = new CalculationDependencyInfo { OriginatingElementIds = { office.UniqueId } } };
        doc.ProjectInformation.CalculationSets = new List<RoomGroup> { new RoomGroup { Name = "Offices", ActiveCalculationId = "handlers-calc" } };
    });

    [Fact]
    public void PhotometricFileUpdaterReloadsTheTypeFromANewFile()
    {
        var doc = HandlerJobsTests.OpenInitialized(revit);
        var symbol = (FamilySymbol)doc.GetElement(new ElementId(1202L));
        // A precision of 0 compares after rounding to whole lumens.
        Assert.Equal(4000, new LuminaireFamilySymbol(symbol).LampLumens, 0);
        // Replaces the lumen figure in the file text with 5000.
        var bytes = Encoding.ASCII.GetBytes(File.ReadAllText("troffer.ies").Replace("1 4000 1", "1 5000 1"));
        // Pads an odd byte count with an ASCII space, so the bytes split evenly into the UTF-16
        // characters that Encoding.Unicode.GetString needs.
        if (bytes.Length % 2 == 1) bytes = [.. bytes, 32];
        HandlerJobsTests.Change(doc, () =>
        {
            // The new path and the new cached content are set in the same transaction, so the
            // updater sees them together.
            symbol.get_Parameter(BuiltInParameter.FILE_PATH_PARAM).Set("troffer-5000.ies");
            symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_PHOTOMETRIC_WEB_CACHE).Set(Encoding.Unicode.GetString(bytes));
        });
        Assert.Equal(5000, new LuminaireFamilySymbol(symbol).LampLumens, 0);
    }

    [Fact]
    public void SharedParametersUpdaterInitializesAnAddedLuminaire()
    {
        var doc = HandlerJobsTests.OpenInitialized(revit);
        FamilyInstance added = null;
        var symbol = (FamilySymbol)doc.GetElement(new ElementId(1202L));
        // The symbol is activated before an instance of it is placed.
        HandlerJobsTests.Change(doc, () => { symbol.Activate(); added = doc.Create.NewFamilyInstance(new XYZ(6, 6, 8), symbol, Autodesk.Revit.DB.Structure.StructuralType.NonStructural); });
        Assert.True(added.SharedParameter(SharedParameter.LuminaireInstanceSwitchOn, false).HasValue);
        // An added luminaire gets a switch-on value and a dimming of 1.0.
        Assert.Equal(1.0, added.SharedParameter(SharedParameter.LuminaireInstanceDimming, false).AsDouble());
    }

    [Fact]
    public void InvalidationUpdaterBlocksTheSetWhoseRoomMoved()
    {
        var doc = HandlerJobsTests.OpenInitialized(revit);
        AddOfficeCalculation(doc);
        HandlerJobsTests.Change(doc, () => ElementTransformUtils.MoveElement(doc, new ElementId(3001L), new XYZ(1, 0, 0)));
        // An empty ActiveCalculationId means the set no longer points at any calculation.
        Assert.Equal("", Assert.Single(doc.ProjectInformation.CalculationSets).ActiveCalculationId);
    }

    [Fact]
    public void CalculationElementUpdaterRenamesTheRoomsCalculation()
    {
        var doc = HandlerJobsTests.OpenInitialized(revit);
        AddOfficeCalculation(doc);
        HandlerJobsTests.Change(doc, () => doc.GetElement(new ElementId(3001L)).get_Parameter(BuiltInParameter.ROOM_NAME).Set("Studio"));
        // Single expects the renamed calculation to be the only one in the document.
        Assert.Contains("Studio", new CalculationManager(doc).FindAllCalculations().Values.Single().Name);
    }
}

/// <summary>The project commands of the main panel and the Project panel.</summary>
[Collection("Revit")]
public class ProjectCommandJobsTests(RevitSession revit)
{
    [Fact]
    public void InitializeProjectCommandInitializesTheProject()
    {
        var doc = revit.Open();
        // A plain Open gives an uninitialized document.
        Assert.False(doc.ElumToolsInitialized());
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ElumToolsInitializeProjectCommand()));
        Assert.True(doc.ElumToolsInitialized());
        Assert.False(ElumToolsApplication.InitializeProjectButton.Visible);
    }

    [Fact]
    public void ProjectInformationCommandShowsTheProjectsVersions()
    {
        var doc = revit.Open();
        var shown = new List<string>();
        var print = UIHost.Print;
        // Swaps UIHost.Print to collect the command's output lines, and restores it in the finally
        // block.
        UIHost.Print = shown.Add;
        try { Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ElumToolsProjectInformationCommand())); }
        finally { UIHost.Print = print; }
        Assert.Contains(shown, line => line.Contains(doc.ElumToolsInfo().ElumToolsDocumentNameId));
        Assert.Contains(shown, line => line.Contains(doc.ElumToolsVersion().ToString()));
    }

    [Fact]
    public void ReinitializeProjectCommandUpgradesTheProjectAgain()
    {
        var doc = revit.Open();
        doc.ElumToolsValidateDocument();
        // Counts the version entries before, because reinitializing adds exactly one more.
        var versions = doc.ProjectInformationElumTools().ProjectVersion().Versions.Count;
        // Lamp lumens typed for a luminaire type stay through the shared parameters' re-binding.
        var type = doc.GetElement(new ElementId(1202L));
        // Sets a lamp-lumen value before reinitializing, to check it survives.
        HandlerJobsTests.Change(doc, () => type.SharedParameter(SharedParameter.LuminaireLampLumens).Set(1750.0));
        Assert.Equal(Result.Succeeded, revit.RunBehindLicence(new ElumToolsReinitializeProjectCommand()));
        Assert.Equal(versions + 1, doc.ProjectInformationElumTools().ProjectVersion().Versions.Count);
        Assert.Equal(1750, type.SharedParameter(SharedParameter.LuminaireLampLumens).AsDouble());
    }

    [Fact]
    public void SanitizeProjectCommandRemovesElumToolsOnceConfirmed()
    {
        var doc = revit.Open();
        var (type, instance) = (doc.GetElement(new ElementId(1202L)), doc.GetElement(new ElementId(3101L)));
        // Read before validation adds the shared parameters, so after sanitizing the type should
        // be back to this count.
        var parameters = type.Parameters.Size;
        Assert.Equal(RevitExtensions.ElumToolsDocumentValidation.Success, doc.ElumToolsValidateDocument());
        Assert.NotNull(type.SharedParameter(SharedParameter.LuminaireLampLumens, true));
        // Adds a set, so the check that calculation sets are removed has something to remove.
        HandlerJobsTests.Change(doc, () => doc.ProjectInformation.CalculationSets = [new RoomGroup { Name = "Offices" }]);
        // The main shared-parameter file goes missing during the removal, as when another manager is disposed and deletes it.
        void DeleteMainFile(object sender, Autodesk.Revit.DB.Events.DocumentChangedEventArgs e) => File.Delete(ApplicationData.SharedParametersFileInfo.FullName);
        // Deletes the main shared-parameter file on every document change during the command. The
        // finally block unhooks the handler.
        doc.Application.DocumentChanged += DeleteMainFile;
        var result = Result.Failed;
        try
        {
            // Confirms each form by clicking its first button whose text starts with "Proceed" or
            // is "OK".
            RevitSession.Answering(form => RevitSession.Descendants(form).OfType<Button>()
                .First(b => b.Text.StartsWith("Proceed") || b.Text == "OK").PerformClick(),
                () => result = revit.RunBehindLicence(new ElumToolsSanitizeProjectCommand()));
        }
        finally { doc.Application.DocumentChanged -= DeleteMainFile; }
        Assert.Equal(Result.Succeeded, result);
        Assert.False(doc.ElumToolsInitialized());
        Assert.Equal(parameters, type.Parameters.Size);
        Assert.Null(instance.SharedParameter(SharedParameter.LuminaireInstanceSwitchOn, true));
        Assert.Empty(doc.ProjectInformation.CalculationSets);
    }
}
