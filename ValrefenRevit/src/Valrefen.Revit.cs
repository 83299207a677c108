/*
 * Shows calc-point results as analysis visualization in Revit views, and keeps each view's display
 * state in the document. Public entry points (update, toggle, hide, reset, restore) pick an
 * instance set through GetCalcPointInstances and pass it, with a PrimitiveMode, to ManageResults.
 * ManageResults rebuilds or removes spatial field primitives on the view's SpatialFieldManager,
 * applies an analysis display style and refreshes the legend. Primitive ids per view and instance
 * are recorded in CalcPointsResultsDisplay so later calls can find and remove them. The persisted
 * ViewResultsInfo holds a view's visibility flag, enabled definition ids and legend placement, and
 * is read back on mode changes, toggles and restores.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Autodesk.Revit.DB.Analysis;
using Autodesk.Revit.Exceptions;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Helios;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

/// <summary>
/// Holds no state of its own: everything it reads or writes lives in the document, in the persisted
/// ViewResultsInfo, the CalcPointsResultsDisplay records and the view's SpatialFieldManager.
/// </summary>
[SupportedOSPlatform("windows")]
public sealed class ViewResults
{
    /// <summary>
    /// Chooses where GetCalcPointInstances takes its instance set from.
    /// </summary>
    public enum InstancesMode
    {
        /// <summary>
        /// Every calc-point definition associated with the view, whether or not anything is drawn
        /// for it.
        /// </summary>
        AllAssociatedWithView,
        /// <summary>
        /// Instances whose primitives are currently recorded for the view in
        /// CalcPointsResultsDisplay, so it reflects what is actually drawn.
        /// </summary>
        WithResultsVisibleInView,
        /// <summary>
        /// Instances listed in the persisted EnabledCalcPointInstanceIds; gives an empty list when
        /// the view has no saved info.
        /// </summary>
        WithResultsEnabledInView
    }

    /// <summary>
    /// The private constructor stops instantiation, leaving only the static members.
    /// </summary>
    ViewResults() { }

    /// <summary>
    /// Selects the branch that ManageResults takes for the given instance set.
    /// </summary>
    private enum PrimitiveMode
    {
        /// <summary>
        /// Clears the field manager, rebuilds and saves the view info as visible with the ids that
        /// produced primitives.
        /// </summary>
        AddUpdate,
        /// <summary>
        /// Flips each given instance between drawn and not drawn, leaving other instances as they
        /// are.
        /// </summary>
        Toggle,
        /// <summary>
        /// Drops the primitives, records and persisted info for the given instances and view.
        /// </summary>
        Remove,
        /// <summary>
        /// Removes the drawn primitives but keeps the persisted info, marked not visible.
        /// </summary>
        Hide,
        /// <summary>
        /// Rebuilds with the view's new mode or metric but saves no view info, so the enabled set
        /// and legend placement are kept.
        /// </summary>
        ChangeModeOrMetric
    }

    /// <summary>
    /// Update the displayed results to use the new view's mode or metric
    /// </summary>
    public static void UpdateModeOrMetric(View view)
    {
        if (view == null)
        {
            Core.StringExtensions.Log("ViewResults.UpdateModeOrMetric: view is null");
            return;
        }

        // Schedule views return here before their document is touched.
        if (view is ViewSchedule)
        {
            return;
        }

        try
        {
            if (view.Document == null)
            {
                Core.StringExtensions.Log($"ViewResults.UpdateModeOrMetric: Document is null for view {view?.Id}");
                return;
            }

            // Only views whose saved info says results are visible get rebuilt, so changing the
            // mode or metric never makes hidden results appear.
            var viewResultsInfo = CalcPointsPersistentDisplayManager.FindViewResultsInfo(view.Document, view.UniqueId);

            if (viewResultsInfo != null && viewResultsInfo.ResultsVisible)
            {
                // When the saved enabled list is empty, the ChangeModeOrMetric branch falls back
                // to every associated instance.
                var instances = GetCalcPointInstances(view, InstancesMode.WithResultsEnabledInView);

                RevitTransactionWrapper.InvokeTransaction(view.Document, () => ManageResults(view, instances, ViewResults.PrimitiveMode.ChangeModeOrMetric), $"Manage {ApplicationData.ProductNameId} results", "Could not manage results");
            }
        }
        catch (Exception e)
        {
            e.Log($"ViewResults.UpdateModeOrMetric: Exception updating mode/metric for view {view?.Id}");
        }
    }

    /// <summary>
    /// Updates the results for a view
    /// </summary>
    public static void UpdateResults(View view)
    {
        if (view == null)
        {
            Core.StringExtensions.Log("ViewResults.UpdateResults: view is null");
            return;
        }

        if (view is ViewSchedule)
        {
            return;
        }

        try
        {
            if (view.Document == null)
            {
                Core.StringExtensions.Log($"ViewResults.UpdateResults: Document is null for view {view?.Id}");
                return;
            }

            // Unlike UpdateModeOrMetric this ignores ResultsVisible, and the AddUpdate branch
            // saves the info as visible, so calling it shows results even in a view that was
            // hidden.
            var instances = GetCalcPointInstances(view, ViewResults.InstancesMode.WithResultsEnabledInView);

            // When the view has no saved info, the instance list is empty and AddUpdate draws
            // every associated instance, saving an empty enabled set.
            RevitTransactionWrapper.InvokeTransaction(view.Document, () => ManageResults(view, instances, ViewResults.PrimitiveMode.AddUpdate), $"Manage {ApplicationData.ProductNameId} results", "Could not manage results");
        }
        catch (Exception e)
        {
            e.Log($"ViewResults.UpdateResults: Exception updating results for view {view?.Id}");
        }
    }

    /// <summary>
    /// Restore the results for views
    /// </summary>
    public static void RestoreResults(IEnumerable<View> views)
    {
        if (views == null)
        {
            Core.StringExtensions.Log("ViewResults.RestoreResults: views collection is null");
            return;
        }

        try
        {
            foreach (var view in views)
            {
                if (view == null)
                {
                    Core.StringExtensions.Log("ViewResults.RestoreResults: Skipping null view in collection");
                    continue;
                }

                // Errors are caught per view, so one failing view is logged and the loop moves on
                // to the rest.
                try
                {
                    if (view.Document == null)
                    {
                        Core.StringExtensions.Log($"ViewResults.RestoreResults: Document is null for view {view.Id}, skipping");
                        continue;
                    }

                    var elumToolsInfo = view.Document.ElumToolsInfo();
                    if (elumToolsInfo?.CalcPointsResultsDisplay == null)
                    {
                        Core.StringExtensions.Log($"ViewResults.RestoreResults: ElumToolsInfo or CalcPointsResultsDisplay is null for view {view.Id}, skipping");
                        continue;
                    }

                    // Only views with no primitives recorded are restored, so views already
                    // showing results are not built twice.
                    if (elumToolsInfo.CalcPointsResultsDisplay.GetInfo(view).Count == 0)
                    {
                        var v = CalcPointsPersistentDisplayManager.FindViewResultsInfo(view.Document, view.UniqueId);

                        // Results come back only where the saved info says they were visible.
                        if (v != null && v.ResultsVisible)
                        {
                            UpdateResults(view);

                            GetSpatialFieldManager(view);

                            // Runs after UpdateResults so the new legend exists, then moves it
                            // back to the saved placement.
                            RevitTransactionWrapper.InvokeTransaction(view.Document, () => MoveLegend(v, view), $"Move {ApplicationData.ProductNameId} legend", "Could not move legend");
                        }
                    }
                }
                catch (Exception e)
                {
                    e.Log($"ViewResults.RestoreResults: Exception restoring results for view {view?.Id}");
                }
            }
        }
        catch (Exception e)
        {
            e.Log("ViewResults.RestoreResults: Exception iterating views collection");
        }
    }

    /// <summary>
    /// Moves the legend by the gap between the saved placement and the current minimum corner of
    /// its bounding box. For example, saved (10, 5, 0) and current (7, 5, 0) give a move of (3, 0,
    /// 0). It does nothing when no placement is saved or the legend has no box in the view.
    /// </summary>
    static void MoveLegend(ViewResultsInfo v, View view)
    {
        var sfm = GetSpatialFieldManager(view);
        if (v.LegendPlacementLocation != null)
        {
            var b = sfm.GetLegend().get_BoundingBox(view);
            var v1 = b?.Min.ToVector3();
            if (v1 != null)
            {
                var v3 = (v.LegendPlacementLocation - v1).ToXYZ();

                sfm.GetLegend().Location.Move(v3);
            }
        }
    }

    /// <summary>
    /// If any instance has primitives recorded, all of them are hidden; otherwise the enabled set
    /// is rebuilt and shown. This works like an on/off switch for the whole view.
    /// </summary>
    public static void ToggleViewResults(View view)
    {
        var visibleInstances = GetCalcPointInstances(view, ViewResults.InstancesMode.WithResultsVisibleInView);

        if (visibleInstances.Count > 0)
        {
            ManageResults(view, visibleInstances, ViewResults.PrimitiveMode.Hide);
        }
        else
        {
            var instances = GetCalcPointInstances(view, ViewResults.InstancesMode.WithResultsEnabledInView);

            ManageResults(view, instances, ViewResults.PrimitiveMode.AddUpdate);
        }
    }

    public static void ToggleSelectedResults(View view, IEnumerable<CalcPointsDefinitionInstance> instances)
    {
        // Only the given instances change state; results of other instances in the view stay as
        // they are.
        RevitTransactionWrapper.InvokeTransaction(view.Document, () => ManageResults(view, instances.ToList(), ViewResults.PrimitiveMode.Toggle), $"Manage {ApplicationData.ProductNameId} results", "Could not manage results");
    }

    public static void HideResults(View view)
    {
        var instances = GetCalcPointInstances(view, ViewResults.InstancesMode.WithResultsVisibleInView);

        RevitTransactionWrapper.InvokeTransaction(view.Document, () => ManageResults(view, instances, ViewResults.PrimitiveMode.Hide), $"Manage {ApplicationData.ProductNameId} results", "Could not manage results");
    }

    /// <summary>
    /// Removes records, persisted info and primitives for every associated instance, then toggles.
    /// With nothing recorded, the toggle takes the AddUpdate path. Because the info was deleted,
    /// the enabled list is empty, so every associated instance is drawn and saved with an empty
    /// enabled set.
    /// </summary>
    public static void ResetResults(View view)
    {
        var instances = GetCalcPointInstances(view, ViewResults.InstancesMode.AllAssociatedWithView);

        ManageResults(view, instances, ViewResults.PrimitiveMode.Remove);

        ToggleViewResults(view);
    }

    static void ManageResults(View view, List<CalcPointsDefinitionInstance> instances, ViewResults.PrimitiveMode mode)
    {
        // The mode and metric are applied to the view first, because AddUpdatePrimitive reads them
        // back from the view.
        view.ApplyCalculationMode();
        view.ApplyCalcPointsMetric();
        var sfm = GetSpatialFieldManager(view);

        // Read before the branch so that AddUpdate saves the existing legend placement instead of
        // losing it.
        Vector3 legendPlacementLocation = CalcPointsPersistentDisplayManager
            .FindViewResultsInfo(view.Document, view.UniqueId)?.LegendPlacementLocation;

        switch (mode)
        {
            case ViewResults.PrimitiveMode.AddUpdate:
                // Clear drops every primitive in the manager, including ones of instances not in
                // the list, so the rebuild starts from nothing.
                sfm.Clear();

                if (instances.Count > 0)
                {
                    // The returned set holds only definitions that actually produced primitives,
                    // and it becomes the saved enabled set.
                    HashSet<string> visibleCalcPointsIds = AddUpdatePrimitives(instances, view, sfm);
                    ViewResultsInfo v = new(view.UniqueId, true, visibleCalcPointsIds, legendPlacementLocation);
                    CalcPointsPersistentDisplayManager.Save(view.Document, v);
                }
                else
                {
                    // An empty enabled list means all associated instances are shown. The empty
                    // set is saved, so later calls also resolve to all instances.
                    instances = GetCalcPointInstances(view, ViewResults.InstancesMode.AllAssociatedWithView);
                    AddUpdatePrimitives(instances, view, sfm);
                    ViewResultsInfo info = new(view.UniqueId, true, [], legendPlacementLocation);
                    CalcPointsPersistentDisplayManager.Save(view.Document, info);
                }

                // The style is applied in its own transaction once the primitives exist.
                RevitTransactionWrapper.InvokeTransaction(view.Document, () => ApplyStyle(view), "ViewResults_ApplyStyle)");
            break;

            case ViewResults.PrimitiveMode.ChangeModeOrMetric:
                sfm.Clear();

                if (instances.Count > 0)
                {
                    AddUpdatePrimitives(instances, view, sfm);
                }
                else
                {
                    instances = GetCalcPointInstances(view, ViewResults.InstancesMode.AllAssociatedWithView);
                    AddUpdatePrimitives(instances, view, sfm);
                }

                RevitTransactionWrapper.InvokeTransaction(view.Document, () => ApplyStyle(view), "ViewResults_ApplyStyle)");
            break;

            case ViewResults.PrimitiveMode.Toggle:
                // On the first toggle, with nothing recorded, the manager is cleared so leftover
                // primitives not tracked in the records do not stay on screen.
                if (view.Document.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(view).Count == 0)
                {
                    sfm.Clear();
                }

                TogglePrimitives(instances, view, sfm, true);

                RevitTransactionWrapper.InvokeTransaction(view.Document, () => ApplyStyle(view), "ViewResults_ApplyStyle)");
            break;

            case ViewResults.PrimitiveMode.Remove:
                // RemovePrimitives with true drops each record too; the persisted info is then
                // deleted and the manager cleared.
                instances.ForEach((CalcPointsDefinitionInstance instance) => RemovePrimitives(instance, view, sfm, true));
            CalcPointsPersistentDisplayManager.DeleteViewResultsInfo(view.Document, view.UniqueId);
            sfm.Clear();
            break;

            case ViewResults.PrimitiveMode.Hide:
                // Hide does not clear the manager; only the primitives recorded for the given
                // instances are removed.
                HidePrimitives(instances, view, sfm);
            break;
        }

        // The legend is refreshed after every mode, in a new transaction or a sub-transaction of
        // one already open.
        RevitTransactionWrapper.InvokeTransaction(view.Document, () => ManageLegend(view, sfm), RevitTransactionWrapper.TransactionWrapper.NewTransactionOrSubTransaction, "Manage results legend.", "Could not manage results legend.");
    }

    static void ManageTextResults(View view, List<CalcPointsDefinitionInstance> instances)
    {
    }

    static void ManageTextResults(View view, CalcPointsDefinitionInstance instance, CalculationMode mode, Metric metric)
    {
    }

    public static List<CalcPointsDefinitionInstance> GetCalcPointInstances(View view, ViewResults.InstancesMode mode)
    {
        switch (mode)
        {
            case ViewResults.InstancesMode.AllAssociatedWithView:
                return [.. view.GetAllAssociatedCalcPointsDefinitions()];

            case ViewResults.InstancesMode.WithResultsVisibleInView:
                // The ids come from the display records, so this lists exactly what has primitives
                // drawn.
                var idsOfShowingResultsInView = view.Document.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(view).Select(i => i.CalcPointsUniqueId);

                // Ids that no longer resolve to an element are dropped by the not-null filter.
                return [.. view.Document.GetElementsFromIds(idsOfShowingResultsInView).WhereNotNullValrefen().Select(e => CalcPointsDefinitionInstance.Create(e))];

            case ViewResults.InstancesMode.WithResultsEnabledInView:
                var viewResultsInfo = CalcPointsPersistentDisplayManager.FindViewResultsInfo(view.Document, view.UniqueId);

                // A view with no saved info yields an empty list, which callers in ManageResults
                // treat as all associated instances.
                return viewResultsInfo != null ? [.. view.Document.GetElements(viewResultsInfo.EnabledCalcPointInstanceIds).WhereNotNullValrefen().Select(x => CalcPointsDefinitionInstance.Create(x))] : [];

            default:
                return [];
        }
    }

    public static void UpdateResultsAllViewsWithResults(Document doc)
    {
        // Each view with recorded results is rebuilt through UpdateResults, which opens one
        // transaction per view.
        doc.ElumToolsInfo().CalcPointsResultsDisplay.GetViews(doc).ForEach(v => UpdateResults(v));
    }

    public static void UpdateLegendLocation(View view)
    {
        // Runs only when results are drawn. It saves the legend's current minimum corner when it
        // differs from the stored one, and copies the visibility flag and enabled ids unchanged.
        if (view.Document.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(view).Count > 0)
        {
            var sfm = GetSpatialFieldManager(view);
            var b = sfm.GetLegend().get_BoundingBox(view);
            var legendPlacementLocation = b?.Min.ToVector3();

            var old = CalcPointsPersistentDisplayManager.FindViewResultsInfo(view.Document, view.UniqueId);

            if (old.ResultsVisible && old.LegendPlacementLocation != legendPlacementLocation)
            {
                RevitTransactionWrapper.InvokeTransaction(view.Document, () => CalcPointsPersistentDisplayManager.Save(view.Document, new ViewResultsInfo(view.UniqueId, old.ResultsVisible, old.EnabledCalcPointInstanceIds, legendPlacementLocation)), "Update legend location", "Could not updated legend location.");
            }
        }
    }

    /// <summary>
    /// Dependent views are resolved to their primary view, so a dependent view and its primary
    /// share one field manager. A view that is not dependent yields no primary element and is used
    /// as it is.
    /// </summary>
    static SpatialFieldManager GetSpatialFieldManager(View view)
    {
        ElementId primaryId = view.GetPrimaryViewId();

        if (view.Document.GetElement(primaryId) is View primary)
        {
            view = primary;
        }

        SpatialFieldManager sfm = SpatialFieldManager.GetSpatialFieldManager(view);

        if (sfm == null)
        {
            // One measurement per point, matching the single-value ValueAtPoint entries that the
            // build methods create.
            sfm = SpatialFieldManager.CreateSpatialFieldManager(view, 1);
            // Hides the analysis configuration name in the legend.
            sfm.LegendShowConfigurationName = false;
        }

        return sfm;
    }

    /// <summary>
    /// Returns the definition ids (not element ids) of instances whose build returned true.
    /// </summary>
    static HashSet<string> AddUpdatePrimitives(IEnumerable<CalcPointsDefinitionInstance> instances, View view, SpatialFieldManager sfm)
    {
        var visibleCalcPoints = new HashSet<string>();

        foreach (var instance in instances)
        {
            if (AddUpdatePrimitive(instance, view, sfm))
            {
                visibleCalcPoints.Add(instance.CalcPointsDefinition.Id);
            }
        }

        return visibleCalcPoints;
    }

    static bool AddUpdatePrimitive(CalcPointsDefinitionInstance instance, View view, SpatialFieldManager sfm)
    {
        // Existing primitives are removed first, keeping the record, so a rebuild does not stack
        // duplicates; the build methods then overwrite the record with the new ids.
        RemovePrimitives(instance, view, sfm, false);

        try
        {
            var mode = view.GetCalculationMode();
            var metric = view.GetCalcPointsMetric();
            var lightComponent = view.GetLightComponent();

            // For the daylight coefficient component, illuminance is shown as daylight factor; any
            // other metric draws nothing and returns false.
            if (lightComponent == HR_DisplayComponent.DaylightCoefficient)
            {
                if (metric == Core.CalcPoints.Metric.Illuminance)
                {
                    metric = Core.CalcPoints.Metric.DaylightFactor;
                }
                else
                {
                    return false;
                }
            }

            // Spatial map mode draws colored faces, and projected definitions are skipped there;
            // otherwise results are drawn as points.
            if (ViewWrapper.Create(view).SpatialMapMode)
            {
                if (instance.CalcPointsDefinition is Core.CalcPoints.ProjectedDefinition)
                {
                    return false;
                }
                else
                {
                    return BuildPrimitivesOnFace(mode, metric, instance, view, sfm);
                }
            }
            else
            {
                return BuildPrimitives(mode, metric, instance, view, sfm);
            }
        }
        catch (ArgumentsInconsistentException e)
        {
            // Logs the definition name, or the instance's full name when there is no definition,
            // and returns false so the calling loop continues with the next instance.
            var fullName = instance.CalcPointsDefinition?.Name ?? instance.Instance.FullName();

            e.Log($"Could not add/update calc points display:  {fullName}{Environment.NewLine}View:  {view.Name}");

            return false;
        }
    }

    static void RemovePrimitives(CalcPointsDefinitionInstance instance, View view, SpatialFieldManager sfm, bool completelyRemove)
    {
        var info = view.Document.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(view, instance);

        if (info?.Primitives != null)
        {
            foreach (var id in info.Primitives)
            {
                try
                {
                    // Each failed removal is ignored, so stale ids, such as ones already gone
                    // after Clear, do not stop the remaining removals.
                    sfm.RemoveSpatialFieldPrimitive(id);
                }
                catch (ArgumentsInconsistentException) { }
                catch (Autodesk.Revit.Exceptions.ArgumentException) { }
            }
        }

        // Only a complete removal drops the record; otherwise the record stays for the rebuild to
        // overwrite.
        if (completelyRemove)
        {
            view.Document.ElumToolsInfo().CalcPointsResultsDisplay.Remove(view, instance);
        }
    }

    static void HidePrimitives(IEnumerable<CalcPointsDefinitionInstance> instances, View view, SpatialFieldManager sfm)
    {
        var existingInfo = CalcPointsPersistentDisplayManager.FindViewResultsInfo(view.Document, view.UniqueId);

        if (existingInfo != null)
        {
            // A non-empty enabled list is replaced by the ids being hidden, so a later show
            // restores that same set. An empty list stays empty, which still means all instances.
            if (existingInfo.EnabledCalcPointInstanceIds.Count > 0)
            {
                existingInfo.EnabledCalcPointInstanceIds = [.. instances.Select(x => x.CalcPointsDefinition.Id)];
            }

            existingInfo.ResultsVisible = false;

            CalcPointsPersistentDisplayManager.Save(view.Document, existingInfo);
        }

        // Primitives and records are both dropped, so queries on the visible set then report
        // nothing for these instances.
        foreach (var instance in instances)
        {
            RemovePrimitives(instance, view, sfm, true);
        }
    }

    static void TogglePrimitives(IEnumerable<CalcPointsDefinitionInstance> instances, View view, SpatialFieldManager sfm, bool completelyRemove)
    {
        // Starts from the set currently drawn, then adds or removes each toggled instance's
        // definition id.
        var visibleCalcPoints = GetCalcPointInstances(view, ViewResults.InstancesMode.WithResultsVisibleInView).Select(x => x.CalcPointsDefinition.Id).ToHashSet();

        foreach (var instance in instances)
        {
            var Info = view.Document.ElumToolsInfo().CalcPointsResultsDisplay.GetInfo(view, instance);

            // No record means the instance is not drawn, so it is built, and its id is added only
            // if something was drawn.
            if (Info == null)
            {
                if (AddUpdatePrimitive(instance, view, sfm))
                {
                    visibleCalcPoints.Add(instance.CalcPointsDefinition.Id);
                }
            }
            else
            {
                RemovePrimitives(instance, view, sfm, completelyRemove);

                visibleCalcPoints.Remove(instance.CalcPointsDefinition.Id);
            }
        }

        // No legend location is passed here, so a toggle saves the info without the previously
        // stored placement. With no set left shown, the view's results are saved as hidden.
        ViewResultsInfo v = new(view.UniqueId, visibleCalcPoints.Count > 0, visibleCalcPoints);

        CalcPointsPersistentDisplayManager.Save(view.Document, v);
    }

    static bool BuildPrimitives(CalculationMode mode, Metric metric, CalcPointsDefinitionInstance instance, View view, SpatialFieldManager sfm)
    {
        bool result = false;

        if (instance.CalcPointsResults != null)
        {
            var resultSchemaIndex = 0;

            // Sets resultSchemaIndex to the registered index of the schema for this mode and
            // metric.
            GetOrCreateResultsSchema(mode, metric, sfm, ref resultSchemaIndex);

            var idsOfAddedPrimitives = new List<int>();
            var results = instance.CalcPointsResults.FindResults(mode.ToString(), metric);

            // True as soon as any result exists for the mode and metric, even before primitives
            // are added.
            result = results.Count() > 0;

            // This schema is built and finished by the first BuildPrimitives call that has results,
            // and nothing in this method reads or writes it afterwards.
            Guid guid = new("8D87948D-CF9C-4518-98A3-55A3450B7D12");

            if (Schema.Lookup(guid) is null)
            {
                SchemaBuilder schemaBuilder = new(guid);
                schemaBuilder.SetSchemaName("ElumToolsCalcIdSchema");
                schemaBuilder.SetDocumentation("Schema for storing calculation IDs for ElumTools primitives");

                // Add calc ID map field
                schemaBuilder.AddSimpleField("PrimitiveCalcIdMap", typeof(string));
                schemaBuilder.SetReadAccessLevel(AccessLevel.Public);
                schemaBuilder.SetWriteAccessLevel(AccessLevel.Public);
                schemaBuilder.Finish();
            }

            foreach (var r in results)
            {
                // Each result is paired with its series, which supplies the point positions in the
                // same order as the values.
                var positions = instance.CalcPointsSeries.FindSeries(r).Positions.Select(p => p.ToXYZ());
                // Values are converted from the metric's value units to its display units for the
                // project's illuminance unit. Each value becomes a one-measurement ValueAtPoint
                // after FiniteNumber.
                var values = r.Values.Select(x => x.ConvertUnits(metric.ValueUnits(), metric.DisplayUnits(ProjectUnits.Illuminance(instance.Instance.Document)))).Select(v => new ValueAtPoint([v.FiniteNumber()]));
                var number = 1000;
                // Points and values are split the same way into chunks of 1000. For example, 2500
                // points give three primitives of 1000, 1000 and 500, and index i pairs matching
                // chunks.
                var pointsParts = positions.SplitValrefen(number).ToList();
                var valuesParts = values.SplitValrefen(number).ToList();

                for (var i = 0; i <= pointsParts.Count - 1; i++)
                {
                    idsOfAddedPrimitives.Add(sfm.AddSpatialFieldPrimitive());

                    var fieldDomainPoints = new FieldDomainPointsByXYZ([.. pointsParts[i]]);

                    sfm.UpdateSpatialFieldPrimitive(

                        idsOfAddedPrimitives[idsOfAddedPrimitives.Count - 1],
                        fieldDomainPoints,
                        new FieldValues([.. valuesParts[i]]),
                        resultSchemaIndex);
                }
            }

            if (result)
            {
                // Records the ids from every result of this instance, replacing any earlier
                // record.
                view.Document.ElumToolsInfo().CalcPointsResultsDisplay.AddUpdate(view, instance, idsOfAddedPrimitives);
            }
        }

        return result;
    }

    static bool BuildPrimitivesOnFace(CalculationMode mode, Metric metric, CalcPointsDefinitionInstance instance, View view, SpatialFieldManager sfm)
    {
        if (instance?.CalcPointsResults == null)
        {
            return false;
        }

        // A definition with no regions has no face to draw on, so nothing is built.
        if (instance.CalcPointsSimpleDefinition.Geometry.Regions.Count() <= 0)
        {
            return false;
        }

        var resultSchemaIndex = 0;

        GetOrCreateResultsSchema(mode, metric, sfm, ref resultSchemaIndex);

        var idsOfAddedPrimitives = new List<int>();
        var results = instance.CalcPointsResults.FindResults(mode.ToString(), metric);
        var result = results.Count() > 0;
        foreach (var r in results)
        {
            var series = instance.CalcPointsSeries.FindSeries(r);
            // Only series whose geometry is a Region3 get a face; others are skipped silently.
            var region = instance.CalcPointsSimpleDefinition.GetSeriesGeometry(series.Id) as Core.Region3;

            if (region != null)
            {
                double finiteNumber = .001;

                var face = Valrefen.Revit.RevitExtensions.CreatePlanarFace(instance.Instance.Document, region, finiteNumber);

                if (face != null)
                {
                    // Maps the series positions to UV coordinates on the created face.
                    var coordinates = Valrefen.Revit.RevitExtensions.CreateFaceCoordinates(face, series.Positions);
                    var values = r.Values.Select(x => x.ConvertUnits(metric.ValueUnits(), metric.DisplayUnits(ProjectUnits.Illuminance(instance.Instance.Document)))).Select(v => new ValueAtPoint([v.FiniteNumber()]));

                    // One primitive per series, bound to the face with the identity transform.
                    idsOfAddedPrimitives.Add(sfm.AddSpatialFieldPrimitive(face, Transform.Identity));
                    sfm.UpdateSpatialFieldPrimitive(
                        idsOfAddedPrimitives[idsOfAddedPrimitives.Count - 1],
                        new FieldDomainPointsByUV(coordinates),
                        new FieldValues([.. values]),
                        resultSchemaIndex);
                }
            }
        }

        // As in BuildPrimitives, this is true whenever results exist, even if no face could be
        // created.
        if (result)
        {
            view.Document.ElumToolsInfo().CalcPointsResultsDisplay.AddUpdate(view, instance, idsOfAddedPrimitives);
        }

        return result;
    }

    /// <summary>
    /// Moves the region along its unit normal by the Z of PointsOffset, extrudes it from -0.1 to
    /// 0.1, and buffers the solid inward by BoundaryOffset. It returns the face whose normal equals
    /// the region normal exactly, or null when none matches.
    /// </summary>
    static PlanarFace GetFace(CalcPointsDefinitionInstance instance, Core.Region3 region)
    {
        Document doc = instance.Instance.Document;
        var pointOffset = instance.CalcPointsSimpleDefinition.Options.RegionOptions.PointsOffset;
        var Z = pointOffset.Z;

        if ((Z) != 0)
        {
            var translate = Core.Transform3.Identity.Translate(region.UnitNormal * Z);

            region = region.Transform(translate);
        }

        var extrusionDefinition = new ExtrusionDefinition("CP Extrusion Definition", region, -.1, .1);

        var solid = doc.CreateBufferedSolid(extrusionDefinition, -instance.CalcPointsSimpleDefinition.Options.RegionOptions.BoundaryOffset, 0, 0, Core.Transform3.Identity, null);

        FaceArray faces = solid.Faces;

        foreach (var face in faces.Cast<PlanarFace>())
        {
            if (face.FaceNormal.ToVector3() == region.UnitNormal)
            {
                return face;
            }
        }

        return null;
    }

    /// <summary>
    /// Builds a rectangle centered on the origin at z = -d3/2 and extrudes it d3 along Z. For
    /// example, d1 = 2, d2 = 4, d3 = 6 give corners at (±1, ±2, -3) extruded up to z = 3.
    /// </summary>
    static Solid CreateRectangularPrism(XYZ center, double d1, double d2, double d3)
    {
        List<Curve> profile_loop = new();
        XYZ pt0 = new(-d1 / 2, -d2 / 2, -d3 / 2);
        XYZ pt1 = new(-d1 / 2, d2 / 2, -d3 / 2);
        XYZ pt2 = new(d1 / 2, d2 / 2, -d3 / 2);
        XYZ pt3 = new(d1 / 2, -d2 / 2, -d3 / 2);
        profile_loop.Add(Line.CreateBound(pt0, pt1));
        profile_loop.Add(Line.CreateBound(pt1, pt2));
        profile_loop.Add(Line.CreateBound(pt2, pt3));
        profile_loop.Add(Line.CreateBound(pt3, pt0));
        CurveLoop curve_loop = CurveLoop.Create(profile_loop);
        SolidOptions options = new(ElementId.InvalidElementId, ElementId.InvalidElementId);

        return GeometryCreationUtilities.CreateExtrusionGeometry(
            new CurveLoop[] { curve_loop }, XYZ.BasisZ, d3, options);
    }

    /// <summary>
    /// Rotates the face's X vector into the XY plane and builds a transform that aligns it with the
    /// X axis. It applies that transform to alignmentEdge and returns the edge's angle from +X in
    /// radians, from Atan2, between -π and π.
    /// </summary>
    static double GetGridRotationAngle(PlanarFace face, Vector3 alignmentEdge)
    {
        var edgeVector = face.XVector.ToVector3();
        var normal = face.FaceNormal.ToVector3();
        var transformToFlatPlane = Transform3.Identity.RotateToXYPlane(normal, Vector3.Origin);
        var edgeVectorOnFlatPlane = edgeVector.Transform(transformToFlatPlane);
        var transformToX = Transform3.Identity.RotateAlign(edgeVectorOnFlatPlane, Vector3.UnitX);
        var rotatedEdge = alignmentEdge.Transform(transformToX);
        var angle = Math.Atan2(rotatedEdge.Y, rotatedEdge.X);

        return angle;
    }

    /// <summary>
    /// Gets an existing results schema if one exists with the desired name, otherwise creates a new one.
    /// </summary>
    static AnalysisResultSchema GetOrCreateResultsSchema(CalculationMode mode, Metric metric, SpatialFieldManager sfm, ref int resultSchemaIndex)
    {
        var resultsSchemaName = ResultsSchemaName(mode, metric);

        // Looks the schema up by name among the registered results; when found, this also sets the
        // index.
        var schema = GetResultSchema(sfm, resultsSchemaName, ref resultSchemaIndex);

        if (schema == null)
        {
            schema = CreateResultsSchema(mode, metric, sfm.Document);

            // A schema that is not found is created and registered, and the index comes from the
            // registration.
            resultSchemaIndex = sfm.RegisterResult(schema);
        }

        return schema;
    }

    static AnalysisResultSchema GetResultSchema(SpatialFieldManager sfm, string name, ref int resultSchemaIndex)
    {
        var resultsIds = sfm.GetRegisteredResults();

        foreach (var resultsId in resultsIds)
        {
            var schema = sfm.GetResultSchema(resultsId);
            // Null names compare as empty strings; when nothing matches, the index is left at -1.
            if ((schema.Name ?? "") == (name ?? ""))
            {
                resultSchemaIndex = resultsId;
                return schema;
            }
        }

        resultSchemaIndex = -1;

        return null;
    }

    static AnalysisResultSchema CreateResultsSchema(CalculationMode mode, Metric metric, Document document)
    {
        var resultsSchemaName = ResultsSchemaName(mode, metric);
        var resultsSchemaDescription = ResultsSchemaDescription(mode, metric);
        var resultsSchema = new AnalysisResultSchema(resultsSchemaName, resultsSchemaDescription);

        // Illuminance metrics are labelled with the project's illuminance unit abbreviation, with
        // a multiplier of 1.
        switch (metric)
        {
            case Core.CalcPoints.Metric.Illuminance:
            case Core.CalcPoints.Metric.VerticalIlluminance:
                resultsSchema.SetUnits([ProjectUnits.Illuminance(document).Abbreviation()], [1]);
                break;

            // Other metrics are labelled in the display units their values are converted to.
            default:
                resultsSchema.SetUnits([metric.DisplayUnits(ProjectUnits.Illuminance(document)).Abbreviation()], [1]);
                break;
        }

        return resultsSchema;
    }

    public static string ResultsSchemaName(CalculationMode mode, Metric metric)
    {
        // The name depends only on the metric, so switching the mode with the same metric reuses
        // the schema already registered.
        return $"{metric.ToResourceString()}{Environment.NewLine}";
    }

    public static string ResultsSchemaDescription(CalculationMode mode, Metric metric)
    {
        // The description puts the product id, the mode and "Analysis" on separate lines.
        return $"{ApplicationData.ProductNameId}{Environment.NewLine}{mode}{Environment.NewLine}{"Analysis"}";
    }

    static AnalysisDisplayStyle ApplyStyle(View view)
    {
        var style = GetStyle(view);

        // The view is changed only when the style differs, and a null style leaves the view's
        // setting untouched.
        if (style != null && (view.AnalysisDisplayStyleId != style.Id))
        {
            view.AnalysisDisplayStyleId = style.Id;
        }

        return style;
    }

    static AnalysisDisplayStyle GetStyle(View view)
    {
        var spatialMapMode = ViewWrapper.Create(view).SpatialMapMode;

        // The view's current style is kept when it has settings that fit the mode: colored
        // surfaces for spatial map mode, markers and text otherwise.
        if (view.AnalysisDisplayStyleId != ElementId.InvalidElementId)
        {
            var style = view.Document.GetElement(view.AnalysisDisplayStyleId) as AnalysisDisplayStyle;

            if (spatialMapMode && style.HasColoredSurfaceSettings())
            {
                return style;
            }
            else if (!spatialMapMode && style.HasMarkersAndTextSettings())
            {
                return style;
            }
        }

        using var collector = new FilteredElementCollector(view.Document);

        collector.OfCategory(BuiltInCategory.OST_AnalysisDisplayStyle);

        var name = spatialMapMode ? AnalysisDisplayInfo.ColoredSurfaceAnalysisDisplayStyleName : AnalysisDisplayInfo.AnalysisDisplayStyleName;
        // Otherwise a style with the fixed name for the mode is looked up, and it is created when
        // none exists.
        var results = collector.FirstOrDefault(x => (x.Name ?? "") == (name ?? "")) as AnalysisDisplayStyle;

        if (results == null)
        {
            if (spatialMapMode)
            {
                results = CreateSpatialMapStyle(name, view);
            }
            else
            {
                results = CreateMarkersStyle(name, view);
            }
        }

        return results;
    }

    static AnalysisDisplayStyle CreateMarkersStyle(string name, View view)
    {
        var collector = new Autodesk.Revit.DB.FilteredElementCollector(view.Document);
        collector.OfClass(typeof(Autodesk.Revit.DB.TextNoteType));
        // Text types are sorted by size so that FirstOrDefault picks the smallest one at least as
        // large as the requested size.
        var textTypes = collector.OrderBy(x => x.get_Parameter(BuiltInParameter.TEXT_SIZE).AsDouble()).ToList();

        var markerSettings = new AnalysisDisplayMarkersAndTextSettings();
        markerSettings.MarkerType = AnalysisDisplayStyleMarkerType.Square;
        // The marker size shrinks with the view scale. For example, a scale of 100 gives 1 / 200 =
        // 0.005, and the label text type is the first at least that size.
        markerSettings.MarkerSize = 1.0 / (2 * view.GetScaleOrDefault());
        markerSettings.TextLabelType = AnalysisDisplayStyleMarkerTextLabelType.ShowAll;
        var textSize = markerSettings.MarkerSize;
        var textType = textTypes.FirstOrDefault(x => x.get_Parameter(BuiltInParameter.TEXT_SIZE).AsDouble() >= textSize);

        if (textType != null)
        {
            markerSettings.TextTypeId = textType.Id;
        }

        markerSettings.Rounding = 1.0;

        var colorSettings = new AnalysisDisplayColorSettings();
        // Gradient from blue at the minimum to red at the maximum, through six intermediate
        // colors.
        colorSettings.ColorSettingsType = AnalysisDisplayStyleColorSettingsType.GradientColor;
        colorSettings.MinColor = new(0, 0, 255);
        List<AnalysisDisplayColorEntry> intermediateColors = [];
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(0, 128, 255)));
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(0, 224, 255)));
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(0, 224, 0)));
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(192, 224, 0)));
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(255, 224, 0)));
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(255, 128, 0)));
        colorSettings.SetIntermediateColors(intermediateColors);
        colorSettings.MaxColor = new(255, 0, 0);

        AnalysisDisplayLegendSettings legendSettings = new()
        {
            Rounding = 1
        };

        // Legend text targets 2 / scale, for example 0.02 at a scale of 100; without a large
        // enough text type, the default text type is kept.
        textSize = 2.0 / view.GetScaleOrDefault();
        textType = textTypes.FirstOrDefault(x => x.get_Parameter(BuiltInParameter.TEXT_SIZE).AsDouble() >= textSize);

        if (textType != null)
        {
            legendSettings.TextTypeId = textType.Id;
            legendSettings.HeadingTextTypeId = textType.Id;
        }

        // The style is created inside its own transaction and returned.
        return RevitTransactionWrapper.InvokeTransaction(view.Document, () => AnalysisDisplayStyle.CreateAnalysisDisplayStyle(view.Document, name, markerSettings, colorSettings, legendSettings), "ViewResults_CreateAnalysisDisplayStyle");
    }

    static AnalysisDisplayStyle CreateSpatialMapStyle(string name, View view)
    {
        var collector = new Autodesk.Revit.DB.FilteredElementCollector(view.Document);
        collector.OfClass(typeof(Autodesk.Revit.DB.TextNoteType));
        var textTypes = collector.OrderBy(x => x.get_Parameter(BuiltInParameter.TEXT_SIZE).AsDouble()).ToList();

        // Colored surfaces are drawn without contour or grid lines; the gradient and legend
        // settings match the markers style.
        var ColoredSurfaceSettings = new AnalysisDisplayColoredSurfaceSettings();
        ColoredSurfaceSettings.ShowContourLines = false;
        ColoredSurfaceSettings.ShowGridLines = false;

        var colorSettings = new AnalysisDisplayColorSettings();
        colorSettings.ColorSettingsType = AnalysisDisplayStyleColorSettingsType.GradientColor;
        colorSettings.MinColor = new(0, 0, 255);
        List<AnalysisDisplayColorEntry> intermediateColors = [];
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(0, 128, 255)));
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(0, 224, 255)));
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(0, 224, 0)));
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(192, 224, 0)));
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(255, 224, 0)));
        intermediateColors.Add(new(new Autodesk.Revit.DB.Color(255, 128, 0)));
        colorSettings.SetIntermediateColors(intermediateColors);
        colorSettings.MaxColor = new(255, 0, 0);

        AnalysisDisplayLegendSettings legendSettings = new()
        {
            Rounding = 1
        };

        var textSize = 2.0 / view.GetScaleOrDefault();
        var textType = textTypes.FirstOrDefault(x => x.get_Parameter(BuiltInParameter.TEXT_SIZE).AsDouble() >= textSize);

        if (textType != null)
        {
            legendSettings.TextTypeId = textType.Id;
            legendSettings.HeadingTextTypeId = textType.Id;
        }

        return RevitTransactionWrapper.InvokeTransaction(view.Document, () => AnalysisDisplayStyle.CreateAnalysisDisplayStyle(view.Document, name, ColoredSurfaceSettings, colorSettings, legendSettings), "ViewResults_CreateAnalysisDisplayStyle");
    }

    /// <summary>
    /// This can be used to unload and reload the analysis display style legend.
    /// </summary>
    public static void ManageLegend(View view, SpatialFieldManager sfm)
    {
        var style = GetStyle(view);
        var legendSettings = style.GetLegendSettings();

        // Flipping ShowLegend and then flipping it back leaves the setting as it was, but the
        // legend is hidden and shown again.
        legendSettings.ShowLegend = !legendSettings.ShowLegend;

        style.SetLegendSettings(legendSettings);

        legendSettings = style.GetLegendSettings();

        legendSettings.ShowLegend = !legendSettings.ShowLegend;

        style.SetLegendSettings(legendSettings);

        // When the legend is shown, the minimum corner of its box is saved as the placement, and
        // the visibility flag and enabled ids are copied unchanged.
        if (legendSettings.ShowLegend)
        {
            ViewResultsInfo viewResultsInfo = CalcPointsPersistentDisplayManager.FindViewResultsInfo(view.Document, view.UniqueId);

            if (viewResultsInfo != null)
            {
                var legendPlacementLocation = sfm.GetLegend().get_BoundingBox(view)?.Min.ToVector3();

                if (legendPlacementLocation != null)
                {
                    ViewResultsInfo viewResults = new(viewResultsInfo.ViewId, viewResultsInfo.ResultsVisible, viewResultsInfo.EnabledCalcPointInstanceIds, legendPlacementLocation);

                    CalcPointsPersistentDisplayManager.Save(view.Document, viewResults);
                }
            }
        }
    }
}
