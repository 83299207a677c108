using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Valrefen.Core;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.Revit;
using Xunit;
using Material = Autodesk.Revit.DB.Material;
using SurfaceType = Valrefen.Revit.SurfaceType;

namespace ValrefenRevit.Tests;

/// <summary>
/// Valrefen.Revit's own rules on the example model of the Revit API stand-in.
/// </summary>
public class ValrefenRevitTests
{
    static Document OpenSample() => new Application().OpenDocumentFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.model.json"));

    static Element Get(Document doc, long id) => doc.GetElement(new ElementId(id));

    // The add-in's start names the product; default settings then replace any saved ones.
    static void StartAddIn()
    {
        ApplicationData.Initialize("www.vendor.example/ElumTools", "ElumTools", "00000000-0000-0000-0000-000000000000",
            new Version(1, 0), typeof(ApplicationData).Assembly.Location, Valrefen.Licensing.LicensedProduct.ElumTools, Valrefen.Licensing.RenewalMode.AsNeeded, _ => { });
        ApplicationData.Settings = new ApplicationSettings();
    }

    [Fact]
    public void CalculationInfo_RoundTripsThroughExtensibleStorage_AndNullRemovesIt()
    {
        var doc = OpenSample();
        var wall = Get(doc, 2001);

        wall.CalculationInfo = new CalculationInfo { Id = "calc-1", Name = "Office", Mode = CalculationMode.Daylighting };

        var stored = wall.CalculationInfo;
        Assert.Equal("calc-1", stored.Id);
        Assert.Equal("Office", stored.Name);
        Assert.Equal(CalculationMode.Daylighting, stored.Mode);
        Assert.Null(Get(doc, 2002).CalculationInfo);

        wall.CalculationInfo = null;
        Assert.Null(wall.CalculationInfo);
    }

    [Fact]
    public void CalculationManager_SavesAndFindsACalculationBesideARecordThatCannotBeRead()
    {
        StartAddIn();
        var doc = OpenSample();
        var manager = new CalculationManager(doc);
        // A calculation storage element whose record holds nothing readable.
        doc.InvokeTransaction(() => DataStorage.Create(doc).SetEntity(new Entity(ExtensibleStorage.CalculationInfoSchema)), "Add storage");

        // Each read of that record reports it in a dialog, closed here.
        EventHandler close = (_, _) => System.Windows.Forms.Application.OpenForms.Cast<System.Windows.Forms.Form>().ToList().ForEach(f => f.Close());
        System.Windows.Forms.Application.Idle += close;
        var saved = doc.InvokeTransaction(() => manager.SaveCalculation(new CalculationInfo { Id = "calc-1", Name = "Office", Mode = CalculationMode.Default }, false), "Save calculation");
        var found = manager.FindCalculationInfo("calc-1")?.Name;
        // A change to the office checks the calculations that depend on it; a renamed calc points instance is carried over.
        var invalidated = doc.InvokeTransaction(() => manager.InvalidateDependencies([new ElumToolsElementId(Get(doc, 3001))]), "Invalidate");
        var renamed = manager.UpdateCalcPointsInstanceId("old", "new");
        var deleted = doc.InvokeTransaction(() => manager.DeleteCalculation("calc-1", false), "Delete calculation");
        System.Windows.Forms.Application.Idle -= close;
        Assert.True(saved);
        Assert.Equal("Office", found);
        Assert.True(invalidated);
        Assert.Equal(0, renamed);
        Assert.True(deleted);
    }

    [Fact]
    public void CalculationManager_ResavingACalculationWithItsPointResultsLeavesOnePointResultsElement()
    {
        StartAddIn();
        var doc = OpenSample();
        var manager = new CalculationManager(doc);
        // As a completed calculation is stored, twice: its rendering with the point results beside it.
        var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        var rendering = Path.Combine(folder, "Office.rsf");
        File.WriteAllText(rendering, "radiosity solution");
        File.WriteAllText(Path.Combine(folder, "CalcPointsResults.pts"), "{}");
        var info = new CalculationInfo { Id = "calc-1", Name = "Office", Mode = CalculationMode.Default };
        doc.InvokeTransaction(() => manager.SaveCalculation(info, rendering), "Save calculation");
        doc.InvokeTransaction(() => manager.SaveCalculation(info, rendering), "Save calculation");

        using var points = new FilteredElementCollector(doc).OfClass(typeof(DataStorage)).WherePasses(new ExtensibleStorageFilter(ExtensibleStorage.CalculationPointsFileSchema!.GUID));
        Assert.Equal(manager.FindCalculationInfo("calc-1")!.CalculationPointsFileInfo.Id, Assert.Single(points.ToList()).UniqueId);
    }

    [Fact]
    public void MaterialMapInfo_TakesRevitColourAndWritesTransmittanceBack()
    {
        var doc = OpenSample();
        var material = (Material)Get(doc, 1101);

        var info = new MaterialMapInfo(material);
        Assert.Equal(235 / 255d, info.ReflectanceColor.R, 6);
        Assert.Equal(0, info.Transmittance, 6);
        Assert.False(info.IsTransmissive());
        Assert.True(MaterialMapInfo.SameRevitProperties(info, material));

        var changed = new MaterialMapInfo(material) { SurfaceType = SurfaceType.Transparent, Transmittance = 0.4 };
        Assert.True(MaterialMapInfo.MaterialsAreUnequal(info, changed));
        Assert.True(changed.IsTransmissive());

        doc.InvokeTransaction(() => MaterialMapInfo.UpdateProperties(material, changed), "Update material");
        Assert.Equal(40, material.Transparency);
        Assert.True(MaterialMapInfo.SameRevitProperties(changed, material));
        Assert.False(MaterialMapInfo.SameRevitProperties(info, material));
    }

    [Fact]
    public void HeliosExport_WritesWallSurfacesWithTheirMaterialAndTheLuminaire()
    {
        StartAddIn();
        var doc = OpenSample();
        // The luminaires' light sources are read through a 3D working view, made from a 3D view type.
        // As the document upgrade does: the project's shared parameters are bound first.
        var parameters = new SharedParameterManager(doc);
        Assert.True(parameters.SharedParameterFileIsInitialized);
        doc.InvokeTransaction(() => parameters.SetupSharedParametersFile(), "Update Project Parameters");
        doc.InvokeTransaction(() => { doc.AddElement(new ViewFamilyType { Name = "3D View", ViewFamily = ViewFamily.ThreeDimensional }, BuiltInCategory.INVALID); }, "Add 3D view type");
        var settings = new HeliosExportSettings(doc, doc.GetLoadedLinkedDocuments(), null, ApplicationData.Settings.Calculation, "Office", "", CalculationMode.Default, default);
        var export = HeliosExport.Create(settings);

        Assert.True(export.InitializeEnvironment());
        export.AddEntities(new[] { Get(doc, 2001), Get(doc, 3101) }.Select(e => new ElementInfo(e)));
        Assert.True(export.FinalizeEnvironment());

        var wall = Assert.Single(export.World.Entities, e => !e.IsLuminaire);
        Assert.Contains("POLYGONS", wall.FileData);
        Assert.Single(export.World.Entities, e => e.IsLuminaire);
        // A new project's category map overrides Walls, so the wall takes that row, not its paint.
        Assert.Contains(export.ExportMaterials.Values, m => m.MaterialName == "Walls" && m.CategoryOverride);
        Assert.NotEmpty(export.World.Photometry);
        Assert.True(File.Exists(export.EnvironmentFilePath));
    }

    [Fact]
    public void LuminaireType_TakesLampLumensTypedAfterItsPhotometricFileIsLoaded()
    {
        StartAddIn();
        var doc = OpenSample();
        var parameters = new SharedParameterManager(doc);
        doc.InvokeTransaction(() => parameters.SetupSharedParametersFile(), "Update Project Parameters");
        // As the Luminaire Manager does: the type loads a file, then the user types lamp lumens.
        var type = new LuminaireFamilySymbol(Get(doc, 1202));
        Assert.False(type.LoadPhotometricFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "troffer.ies")).HasParseErrors);
        doc.InvokeTransaction(() => type.LampLumens = 1234, "Lamp lumens");
        Assert.Equal(1234, type.SourceDefinition.LampLumens, 6);
    }

    [Fact]
    public void CalcPointsInvalidationUpdater_BlocksTheCalculationSetWhoseCalculationDependsOnTheChangedRoom()
    {
        StartAddIn();
        var doc = OpenSample();
        var (office, meeting) = (Get(doc, 3001), Get(doc, 3002));
        doc.InvokeTransaction(() =>
        {
            // As the document upgrade does: the document is marked as ElumTools' own.
            doc.AddElement(new ViewFamilyType { Name = "Drafting", ViewFamily = ViewFamily.Drafting }, BuiltInCategory.INVALID);
            doc.FindOrCreateWorkingViewDrafting(ElumToolsWorkingView.ProjectInformation).ProjectVersion(new ElumToolsVersionInfo());
            // A calculation of the office, running in the batch calculation manager for its set.
            var dependencies = new CalculationDependencyInfo { OriginatingElementIds = { office.UniqueId } };
            DataStorage.Create(doc).CalculationInfo = new CalculationInfo { Id = "calc-1", Name = "Office", Mode = CalculationMode.Default, DependencyInfo = dependencies };
            doc.ProjectInformation.CalculationSets = new List<RoomGroup> { new RoomGroup { Name = "Offices", ActiveCalculationId = "calc-1" } };
        }, "Add calculation");
        new CalcPointsInvalidationUpdater().Register(doc);

        // A room the calculation does not depend on leaves it valid.
        doc.InvokeTransaction(() => ElementTransformUtils.MoveElement(doc, meeting.Id, new XYZ(1, 0, 0)), "Move meeting room");
        Assert.Equal("calc-1", Assert.Single(doc.ProjectInformation.CalculationSets).ActiveCalculationId);

        // The set's export is blocked (the recommended answer), so it no longer runs the calculation.
        doc.InvokeTransaction(() => ElementTransformUtils.MoveElement(doc, office.Id, new XYZ(1, 0, 0)), "Move office");
        Assert.Equal("", Assert.Single(doc.ProjectInformation.CalculationSets).ActiveCalculationId);
    }

    [Fact]
    public void CalculationTaskManager_KeepsTheFilesOfAnUntrackedTaskCompletedWithinFourHours()
    {
        StartAddIn();
        // A temporary folder of its own, apart from the one the start cleans up in the background.
        ApplicationData.Settings = new ApplicationSettings { FileSystem = new FileSystemSettings { UserLocalTemporaryFolderPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()) } };
        // The viewer finished a calculation of an earlier session: its task file and results are fresh.
        var folder = ApplicationData.FileSystem.UserLocalTemporaryCalculationTasksFolder;
        var task = new CalculationTask("calc-9", "", "", "Office.env", folder.FullName);
        task.End(true);
        new ValrefenDataContractSerializer<CalculationTask>().SaveFile(new Version(1, 0), task, task.TaskUpdateFilePath);
        File.WriteAllText(Path.Combine(folder.FullName, "Office.calc-9.calcInfo"), "{}");

        Assert.Empty(new CalculationTaskManager().GetActiveTasks());
        Assert.Equal(2, folder.GetFiles().Count(f => f.Name.Contains("calc-9")));
    }

    [Fact]
    public void DaylightExteriorGeometryFinder_ListsAnElementSeenThroughTwoWindowsOnce()
    {
        StartAddIn();
        var doc = OpenSample();
        var window = (FamilyInstance)Get(doc, 94006);
        // A second window in the same wall: both look onto the wall across the room.
        FamilyInstance second = null;
        doc.InvokeTransaction(() =>
        {
            window.Symbol.Activate();
            second = doc.Create.NewFamilyInstance(new XYZ(20, 0, 7), window.Symbol, window.Host, Autodesk.Revit.DB.Structure.StructuralType.NonStructural);
        }, "Add window");
        var portals = new[] { window, second }.Select(w => DaylightPortal.Create(w, MaterialMap.GetMaterialMaps(doc)));

        // The finder reports its timings in a message box, closed here.
        EventHandler close = (_, _) => System.Windows.Forms.Application.OpenForms.Cast<System.Windows.Forms.Form>().ToList().ForEach(f => f.Close());
        System.Windows.Forms.Application.Idle += close;
        var found = new DaylightExteriorGeometryFinder((View3D)Get(doc, 4001), new SphericalRayCreator(15)).Find(portals).Select(e => e.Id.Value).ToList();
        System.Windows.Forms.Application.Idle -= close;
        Assert.Contains(2003, found);
        Assert.Equal(found.Distinct(), found);
    }

    [Fact]
    public void SharedParameterManager_BindsTheOptionalLuminaireParametersWhenTheSettingsAskForThem()
    {
        StartAddIn();
        ApplicationData.Settings.Calculation.Luminaires.ParameterMode = LuminaireParameterMode.RequiredAndOptional;
        var doc = OpenSample();
        var parameters = new SharedParameterManager(doc);
        doc.InvokeTransaction(() => parameters.SetupSharedParametersFile(), "Update Project Parameters");

        var type = Get(doc, 1202);
        Assert.NotNull(type.SharedParameter(SharedParameter.Depth));
        Assert.NotNull(type.SharedParameter(SharedParameter.HousingColor));
        Assert.Null(Get(doc, 3101).SharedParameter(SharedParameter.Depth));
    }
}
