/*
 * Reacts to events from a shared calculation task manager by bringing results written beside each
 * task's environment file back into the matching open Revit document. When a viewer closes, the
 * saved display info is reloaded and stored on the calculation. When a task finishes, its
 * settings, calc point results and radiosity solution file are written through separate
 * transactions, along with the placed luminaires for layout assistant runs; orphaned renderings
 * are then removed and results views refreshed. UIApp must be set before events arrive, since
 * document lookup walks its open documents. A completed task is ignored unless
 * CalculationInfoCache holds an entry under its calculation id.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Autodesk.Revit.DB;
using Valrefen.Revit.My;
using Valrefen.WeatherData;

namespace Valrefen.Revit;

public class ElumToolsCalculationManager
{
    public static Autodesk.Revit.UI.UIApplication UIApp { get; set; }

    public static CalculationTaskManager TaskManager
    {
        get => _TaskManager;
        set => _TaskManager = value;
    }

    private static CalculationTaskManager __TaskManager;
    /// <summary>
    /// Both accessors are synchronized on the type. The setter detaches the handlers from the
    /// previous manager before attaching them to the new one, so each manager raises these events
    /// into this class at most once and a replaced manager stops driving it.
    /// </summary>
    private static CalculationTaskManager _TaskManager
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        get { return __TaskManager; }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            if (__TaskManager != null)
            {
                __TaskManager.ViewerClosed -= TaskManager_ViewerClosed;
                __TaskManager.TaskCompleted -= TaskManager_TaskCompleted;
            }
            __TaskManager = value;
            if (__TaskManager != null)
            {
                __TaskManager.ViewerClosed += TaskManager_ViewerClosed;
                __TaskManager.TaskCompleted += TaskManager_TaskCompleted;
            }
        }
    }

    /// <summary>
    /// Keyed by calculation id. TaskManager_TaskCompleted reads it with a default lookup, so a
    /// missing key makes the completed task a no-op.
    /// </summary>
    public static Dictionary<string, CalculationInfo> CalculationInfoCache { get; set; } = new Dictionary<string, CalculationInfo>();

    static ElumToolsCalculationManager()
    {
        // Assigning through the private setter wires the event handlers before any task can run.
        _TaskManager = new CalculationTaskManager();
    }

    private static void TaskManager_ViewerClosed(CalculationTask task)
    {
        Document doc = FindTaskDocument(task);
        if (doc == null)
            return;

        CalculationManager manager = new CalculationManager(doc);
        CalculationInfo info = manager.FindCalculationInfo(task.CalculationId);
        if (info == null)
            return;

        // load display info
        string displayInfoPath = Path.Combine(Path.GetDirectoryName(task.EnvironmentFilePath), "DisplayInfo.settings");
        // The display info file is read from the same folder as the task's environment file, and
        // the loaded object replaces the calculation's display info before it is saved.
        ValrefenDataContractSerializer<DisplayInfo> serializer = new ValrefenDataContractSerializer<DisplayInfo>();
        info.DisplayInfo = serializer.LoadFile(displayInfoPath).DataObject;

        RevitTransactionWrapper.InvokeTransaction(doc, () =>
        {
            TaskManager.ResetCalculationGroups(task, doc);
            manager.SaveCalculation(info, true);
        }, "Save viewpoint.", "Could not save viewpoint.");
    }

    private static void TaskManager_TaskCompleted(CalculationTask task)
    {
        CalculationInfo calculationInfo = CalculationInfoCache.GetValueOrDefaultValrefen(task.CalculationId);
        if (calculationInfo == null)
            return;

        Document document;
        document = FindTaskDocument(task);
        if (document == null)
            return;

        using (ElumToolsProgressForm form = new ElumToolsProgressForm(false))
        {
            form.SetMainMessage("Loading calculation results.", calculationInfo.NameDescription, My.Resources.Images.AboutElumToolsCommand_Large);
            form.SetProgressMarquee("Initializing...");

            // The settings are stored on the calculation before the mode-specific updates, which
            // read them back through calculationInfo.CalculationSettings.
            calculationInfo.CalculationSettings = GetCalculationSettings(task);

            // set calculated utc
            calculationInfo.CalculatedUtc = task.EndTime;

            // Modes other than these two go straight to the rendering cleanup and view refresh
            // below.
            switch (task.Mode)
            {
                case CalculationTaskMode.Radiosity:
                    // load calcpoints
                    form.SetProgressMarquee("Updating calc points...");
                    // Radiosity runs read the fixed CalcPointsResults.pts file in the environment
                    // folder. The solution file comes from the environment file path with an .rsf
                    // extension.
                    RevitTransactionWrapper.InvokeTransaction(document, () => UpdateCalcPointsResults(document, task, calculationInfo.CalculationSettings, task.EnvironmentFilePath, false), "Update calc points results from completed calculation.", "Could not update calc points results from completed calculation.");

                    // restore file, rsf, and databse and create tour
                    form.SetProgressMarquee("Updating rendering and calculation info...");
                    RevitTransactionWrapper.InvokeTransaction(document, () => SaveCalculationInfoAndRadiositySolutionFile(document, task, calculationInfo, task.EnvironmentFilePath), "Save calculation info and radiosity solution file from completed calculation.", "Could not update calculation info and radiosity solution file from completed calculation.");

                    TaskManager.ResetCalculationGroups(task, document);
                    break;

                case CalculationTaskMode.LayoutAssistant:
                    // load info
                    form.SetProgressMarquee("Loading layout assistant results...");
                    LuminaireLayoutAssistant assistant = LoadAssistant(task);
                    // load results
                    CalculationManager.SuppressInvalidationAlerts = true;// suppress alerts for layout assistant save
                    RevitTransactionWrapper.InvokeTransaction(document, () => LoadLayoutAssistantResults(document, assistant, calculationInfo), "Load Layout Assistant luminaire instances.", "Could not load Layout Assistant results.");
                    // The flag is cleared right after the load, so the later calc point and
                    // solution file saves report alerts as usual.
                    CalculationManager.SuppressInvalidationAlerts = false;
                    // Without a selected result no luminaires were placed, so calc points and the
                    // solution file are left untouched.
                    if (assistant.SelectedResult != null)
                    {
                        // load calcpoints
                        form.SetProgressMarquee("Updating calc points...");
                        // Here both files come from the selected result's world file: results from
                        // that path with a .pts extension and the solution file from it with .rsf.
                        RevitTransactionWrapper.InvokeTransaction(document, () => UpdateCalcPointsResults(document, task, calculationInfo.CalculationSettings, assistant.SelectedResult.WorldFilePath, true), "Update calc points results from Layout Assistant.", "Could not update calc points results from Layout Assisant.");

                        // restore rsf and databse and create tour
                        form.SetProgressMarquee("Updating rendering and calculation info...");
                        RevitTransactionWrapper.InvokeTransaction(document, () => SaveCalculationInfoAndRadiositySolutionFile(document, task, calculationInfo, assistant.SelectedResult.WorldFilePath), "Save calculation info and radiosity solution file from completed calculation.", "Could not update calculation info and radiosity solution file from completed calculation.");
                    }

                    break;
            }

            // manage renderings
            form.SetProgressMarquee("Managing renderings...");
            CalculationManager cm = new CalculationManager(document);
            // Cleanup and the view refresh run for every mode once the mode-specific updates are
            // done.
            cm.DeleteOrphanedCalculationsAndRenderings();

            // update results views
            form.SetProgressMarquee("Updating results views...");
            ViewResults.UpdateResultsAllViewsWithResults(document);
        }
    }

    /// <summary>
    /// Places luminaires at the assistant's selected layout positions by reusing the assistant's
    /// template luminaire. Existing luminaires of the same type inside the boundary are deleted,
    /// except the template and masked ones. The template is turned to the layout rotation and then
    /// either moved onto the first position or copied there; every later position gets a copy
    /// offset from where the template then stands. Only copies are added to the calculation's
    /// dependency info.
    /// </summary>
    private static void LoadLayoutAssistantResults(Document document, LuminaireLayoutAssistant assistant, CalculationInfo calculationInfo)
    {
        if (assistant.SelectedResult == null)
            return;

        // drop off the extraneous luminaires
        LuminaireFamilyInstance luminaire = GetAssistantLuminaire(document, assistant);
        List<BoundaryElement> boundaryElements = GetAssistantBoundaryElements(document, assistant);

        // The custom data must contain PhaseId, MaskElementIds and BoundaryElementIds. The id
        // lists are comma-separated unique ids, and a missing key makes the dictionary indexer
        // throw.
        Phase phase = (Phase)document.GetElement(assistant.Info.CustomData["PhaseId"]);
        string[] maskElements = assistant.Info.CustomData["MaskElementIds"].Split(',');

        Transform3 lumTransform = luminaire.Instance.GetTransform().ToTransform3();
        List<ElementId> added = new List<ElementId>();
        List<LuminaireFamilyInstance> existingLayoutLuminaires = new List<LuminaireFamilyInstance>(), layoutLuminaires = new List<LuminaireFamilyInstance>();
        RevitExtensions.FindExistingLuminaires(luminaire.Instance.Document, boundaryElements, phase, null, luminaire.Symbol, existingLayoutLuminaires, layoutLuminaires);
        // The template is taken out of the delete list. If it was in that list, it lies inside the
        // boundary, and unless it is masked it is moved onto the first layout position instead of
        // being copied.
        bool wereLuminairesFound = existingLayoutLuminaires.RemoveAll(x => (x.Instance.UniqueId ?? "") == (luminaire.Instance.UniqueId ?? "")) > 0;
        bool isLuminaireMasked = maskElements.Contains(luminaire.Instance.UniqueId);
        // Example: an item rotation of 90 degrees gives about 1.571 radians; with the template's
        // Orient also at 1.571, the difference is 0 and no rotation is applied.
        double rotation = ValrefenUnitConversion.ToRadians(assistant.LayoutSettings.ItemRotation) - luminaire.Orient;

        RevitTransactionWrapper.InvokeTransaction(document, () =>
        {
            DeleteExistingLuminaires(existingLayoutLuminaires, maskElements);
        }, "Delete luminaires according to layout assistant results.", "Could not delete luminaires from layout assistant results.");

        // move to starting position with incurrent rotation
        if (rotation != 0)
        {
            // The axis is vertical through the template's position, so turning the template
            // changes its orientation but not its location. This keeps lumTransform.Translation
            // valid as the copy origin.
            Line axis = Line.CreateBound(lumTransform.Translation.ToXYZ(), lumTransform.Translation.ToXYZ() + XYZ.BasisZ);
            RevitTransactionWrapper.InvokeTransaction(document, () =>
            {
                ElementTransformUtils.RotateElement(document, luminaire.Instance.Id, axis, rotation);
            }, "Locate luminaires from layout assistant results.", "Could not rotate luminaire from layout assistant results.");
        }
        // Tracks where the template currently stands. It stays null until the first item is
        // placed, so if that placement throws, the next item is handled as the first.
        Vector3 lastIndividualPosition = null;

        // create other luminaires according to layout assistant results
        foreach (RegionLayoutItem item in assistant.SelectedResult.Layout.ValidItems)
        {
            try
            {
                if (lastIndividualPosition == null)
                {
                    Vector3 originalPosition = lumTransform.Translation;
                    Vector3 movedPosition = item.Position;
                    // Z is dropped, so luminaires keep the template's mounting height and move
                    // only in plan.
                    Vector3 translation = (movedPosition - originalPosition).WithZ(0);

                    if (wereLuminairesFound && !isLuminaireMasked)
                    {
                        RevitTransactionWrapper.InvokeTransaction(document, () =>
                        {
                            ElementTransformUtils.MoveElement(document, luminaire.Instance.Id, translation.ToXYZ());
                        }, "Locate luminaires from layout assistant results.", "Could not move luminaire from layout assistant results.");

                        // The template itself now stands at the first item, so later copies are
                        // offset from here.
                        lastIndividualPosition = movedPosition;
                    }
                    else
                    {
                        ICollection<ElementId> ids = RevitTransactionWrapper.InvokeTransaction(document, () => { return ElementTransformUtils.CopyElement(document, luminaire.Instance.Id, translation.ToXYZ()); },
                        "Locate luminaires from layout assistant results.", "Could not copy luminaire from layout assistant results.");
                        // The copy landed on the first item while the template stayed at its
                        // original spot, so later offsets are measured from there.
                        lastIndividualPosition = originalPosition;

                        added.AddRange(ids);
                    }
                }
                else
                {
                    // Example: a template at (0,0) is moved to a first item at (2,0); a next item
                    // at (5,1) gets offset (3,1), which puts the copy exactly on (5,1).
                    Vector3 translation = (item.Position - lastIndividualPosition).WithZ(0);
                    ICollection<ElementId> ids = RevitTransactionWrapper.InvokeTransaction(document, () => { return ElementTransformUtils.CopyElement(document, luminaire.Instance.Id, translation.ToXYZ()); },
                                "Locate luminaires from layout assistant results.", "Could not copy luminaire from layout assistant results.");
                    added.AddRange(ids);
                }
            }
            catch (Exception ex)
            {
                // A failing item is logged and skipped, so the remaining positions are still
                // placed.
                ex.Log("Could not locate luminaire from layout assistant results.");
            }
        }

        // remove rotation
        if (!(wereLuminairesFound && !isLuminaireMasked) && rotation != 0)
        {
            Line axis = Line.CreateBound(lumTransform.Translation.ToXYZ(), lumTransform.Translation.ToXYZ() + XYZ.BasisZ);
            RevitTransactionWrapper.InvokeTransaction(document, () =>
            {
                ElementTransformUtils.RotateElement(document, luminaire.Instance.Id, axis, -rotation);
            }, "Locate luminaires from layout assistant results.", "Could not rotate luminaire from layout assistant results.");
        }

        // regulation expects luminaires to be in dependency
        added.Select(id => document.GetElement(id)).ForEachValrefen(element => calculationInfo.DependencyInfo.IncludedElementIds.Add(new ElumToolsElementId(element)));
    }

    /// <summary>
    /// Returns the first open project document whose ElumTools document name id equals the task's
    /// ParentId, treating null on either side as empty. Family and linked documents are skipped,
    /// and null is returned when none matches.
    /// </summary>
    private static Document FindTaskDocument(CalculationTask task)
    {
        foreach (Document thisDoc in UIApp.Application.Documents)
        {
            if (thisDoc.IsFamilyDocument || thisDoc.IsLinked)
                continue;

            if ((thisDoc.RevitDocument().ElumToolsDocumentNameId ?? "") == (task.ParentId ?? ""))
                return thisDoc;
        }
        return null;
    }
    private static LuminaireLayoutAssistant LoadAssistant(CalculationTask task)
    {
        ValrefenDataContractSerializer<LuminaireLayoutAssistant> serializer = new ValrefenDataContractSerializer<LuminaireLayoutAssistant>();
        // The assistant file shares the environment file's folder and base name, with a
        // .layoutassistant extension.
        return serializer.LoadFile(Path.ChangeExtension(task.EnvironmentFilePath, ".layoutassistant")).DataObject;
    }
    private static LuminaireFamilyInstance GetAssistantLuminaire(Document doc, LuminaireLayoutAssistant assistant)
    {
        // Returns null when the element is not recognised as a luminaire family instance.
        var instance = doc.GetElement(assistant.Info.LuminaireId) as FamilyInstance;
        if (LuminaireFamilyInstance.IsLuminaireFamilyInstance(instance))
            return new LuminaireFamilyInstance(instance);
        return null;
    }
    private static List<BoundaryElement> GetAssistantBoundaryElements(Document doc, LuminaireLayoutAssistant assistant)
    {
        string ids = assistant.Info.CustomData["BoundaryElementIds"];
        string[] split = ids.Split(',');
        // Each entry is resolved through Document.GetElement with a string, that is, by unique id.
        IEnumerable<ElementInfo> infos = split.Select(x => new ElementInfo(doc.GetElement(x)));
        var results = BoundaryElement.Create(infos, false);
        return results.ToList();
    }
    private static void DeleteExistingLuminaires(IEnumerable<LuminaireFamilyInstance> luminaires, IEnumerable<string> excludeElementIds)
    {
        // Copied to a list, so masked luminaires can be removed without changing the caller's
        // sequence.
        var deleteLuminaires = luminaires.ToList();
        deleteLuminaires.RemoveAll(x => excludeElementIds.Contains(x.Instance.UniqueId));
        foreach (LuminaireFamilyInstance item in deleteLuminaires)
        {
            item.Instance.Document.Delete(item.Instance.Id);
        }
    }


    /// <summary>
    /// Applies calc point results from files beside environmentFilePath to the matching definition
    /// elements. Returns false when the path is empty or the results file yields no results.
    /// Otherwise it returns true, even if no definition matched an element.
    /// </summary>
    private static bool UpdateCalcPointsResults(Document doc, CalculationTask task, HeliosCalculationSettings settings, string environmentFilePath, bool useEnvironmentResults)
    {
        if (string.IsNullOrEmpty(environmentFilePath))
            return false;

        // update calc points
        DateTime calculated = DateTime.UtcNow;
        // The definitions and series files have fixed names in the environment folder; only the
        // results file depends on useEnvironmentResults.
        string definitionPath = Path.Combine(Path.GetDirectoryName(environmentFilePath), "CalcPointsDefinitions.pts");
        string seriesPath = Path.Combine(Path.GetDirectoryName(environmentFilePath), "CalcPointsSeries.pts");
        string resultsPath = useEnvironmentResults ? Path.ChangeExtension(environmentFilePath, ".pts") : Path.Combine(Path.GetDirectoryName(environmentFilePath), "CalcPointsResults.pts");
        Valrefen.Core.CalcPoints.DefinitionGroup definitions = LoadCalcPointsDefinitions(definitionPath);
        SeriesGroup seriesGroup = LoadCalcPointsSeries(seriesPath);
        ResultGroup calcPointsResults = LoadCalcPointsResults(resultsPath);
        if (calcPointsResults == null)
            return false;
        if (calcPointsResults.Results.IsNullOrEmptyValrefen())
            return false;

        CalculationMode mode = task.CalcPointsLayerId.ParseEnumOrDefault(CalculationMode.None);
        foreach (Valrefen.Core.CalcPoints.Definition definition in definitions.Definitions)
        {
            // find local results
            CalcPointsDefinitionInstance instance = CalcPointsDefinitionInstance.Create(doc.GetElement(definition.Id));
            // Definitions for which no instance can be created from this document are skipped.
            if (instance == null)
                continue;

            // newly calculated series results
            IEnumerable<Series> instanceSeries = seriesGroup.DefinitionIdLookup[definition.Id];
            IEnumerable<SeriesResult> results = instanceSeries.SelectMany(s => calcPointsResults.FindResults(s));
            // Every result is stamped with the task's calculation id and the single timestamp
            // taken before the loop, so all definitions from one run share the same calculated
            // time.
            results = results.Select(r => r.WithCalculationId(task.CalculationId).WithCalculatedUniversal(calculated));

            // filter out direct results
            if (settings.DirectOnlyEnviornment)
            {
                results = results.Where(r => r.Metric != Metric.DirectIlluminance);
            }

            // apply local results
            if (!results.IsNullOrEmptyValrefen())
            {
                // Only non-empty result sets are applied, so a definition with no new results is
                // not passed to AddUpdateSeriesResults and keeps what it held.
                instance.AddUpdateSeriesResults(mode, instanceSeries, results);
            }

            if (mode == CalculationMode.Daylighting)
            {
                // For daylighting runs the site and condition stamps are copied from the settings
                // when daylighting is enabled, and cleared to null otherwise. This happens even
                // when no results were applied.
                instance.DaylightingSite = settings.Daylighting.DaylightEnabled ? settings.Daylighting.DaylightingSiteStamp : null;
                instance.DaylightingCondition = settings.Daylighting.DaylightEnabled ? settings.Daylighting.DaylightingConditionStamp : null;
            }
        }

        return true;
    }

    private static Valrefen.Core.CalcPoints.DefinitionGroup LoadCalcPointsDefinitions(string filepath)
    {
        ValrefenDataContractSerializer<Valrefen.Core.CalcPoints.DefinitionGroup> serializer = new ValrefenDataContractSerializer<Valrefen.Core.CalcPoints.DefinitionGroup>();
        return serializer.LoadFile(filepath).DataObject;
    }
    private static SeriesGroup LoadCalcPointsSeries(string filepath)
    {
        ValrefenDataContractSerializer<SeriesGroup> serializer = new ValrefenDataContractSerializer<SeriesGroup>();
        return serializer.LoadFile(filepath).DataObject;
    }
    private static ResultGroup LoadCalcPointsResults(string filepath)
    {
        ValrefenDataContractSerializer<ResultGroup> serializer = new ValrefenDataContractSerializer<ResultGroup>();
        return serializer.LoadFile(filepath).DataObject;
    }

    private static bool SaveCalculationInfoAndRadiositySolutionFile(Document doc, CalculationTask task, CalculationInfo calculationInfo, string environmentFilePath)
    {
        // The solution file is expected beside environmentFilePath with the same base name and an
        // .rsf extension. The method returns true whenever the save returns.
        string radiositySolutionFile = Path.ChangeExtension(environmentFilePath, ".rsf");
        CalculationManager manager = new(doc);
        manager.SaveCalculation(calculationInfo, radiositySolutionFile);
        return true;
    }

    /// <summary>
    /// Load calculation settings from CalculationSettings.settings file
    /// </summary>
    private static Valrefen.Helios.HeliosCalculationSettings GetCalculationSettings(CalculationTask task)
    {
        // Any exception while locating or reading the file is swallowed, so callers get null both
        // for a missing file and for an unreadable one.
        try
        {
            string settingsPath = Path.Combine(Path.GetDirectoryName(task.EnvironmentFilePath), "CalculationSettings.settings");
            if (File.Exists(settingsPath))
            {
                ValrefenDataContractSerializer<Valrefen.Helios.HeliosCalculationSettings> serializer = new ValrefenDataContractSerializer<Valrefen.Helios.HeliosCalculationSettings>();
                return serializer.LoadFile(settingsPath).DataObject;
            }
        }
        catch (Exception)
        {
            // If loading fails, return null
        }
        return null;
    }
}
