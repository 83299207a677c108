using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Revit;
using System;
using System.Collections.Generic;
using System.Linq;
using Definition = Valrefen.Core.CalcPoints.Definition;
using DialogResult = System.Windows.Forms.DialogResult;

namespace ElumTools;

/// <summary>Provides functionality for adding and editing calc points.</summary>
[System.Runtime.Versioning.SupportedOSPlatform("windows")]
public sealed class AddEditCalcPoints
{
    private AddEditCalcPoints()
    {
    }

    /// <summary>Adds new or edits existing calc points for a set of elements.</summary>
    /// <param name="uiApp">The instance of the Revit UIApplication.</param>
    /// <param name="element">The element.</param>
    /// <param name="defaultCalcPointSettings">The settings provider to use for new calc points</param>
    /// <returns>true if calc points are successfully added or edited, false to abort.</returns>
    public static bool Edit(UIApplication uiApp, BoundaryElement element, ElumToolsSettingsType defaultCalcPointSettings)
    {
        // A null element aborts with false instead of being passed on to the collection overload.
        return element is null
            ? false
            : Edit(uiApp, [element.Element], defaultCalcPointSettings);
    }

    /// <summary>Adds new or edits existing calc points for a set of elements.</summary>
    /// <param name="uiApp">The instance of the Revit UIApplication.</param>
    /// <param name="elements">The elements.</param>
    /// <param name="defaultCalcPointSettings">The settings provider to use for new calc points</param>
    /// <returns>true if calc points are successfully added or edited, false to abort.</returns>
    public static bool Edit(UIApplication uiApp, IEnumerable<ElementInfo> elements, ElumToolsSettingsType defaultCalcPointSettings)
    {
        if (elements.IsNullOrEmptyValrefen())
        {
            return false;
        }

        IEnumerable<CalcPointsDefinitionInstance> existing = ElumToolsCommandCache.GetCalcPointsDefinitionInstances(elements.Select(e => e.Element));
        if (existing.Count() == 0)
        {
            // A filled region offers the extra cut-plane projection option. Other boundary types
            // only offer boundary or line points.
            if (elements.All(e => e.Element is FilledRegion))
            {
                int e_result = RevitMessages.AccessNonExistentRegionCalcPointsAndAllowNew();
                // The dialog returns 1 for new boundary points, 2 for new line points, and 3 for
                // projecting onto the cut plane. Any other value, such as a cancel, returns false.
                return e_result switch
                {
                    1 => Add(uiApp, BoundaryElement.Create(elements, false), defaultCalcPointSettings),
                    2 => Add(uiApp, LineElement.Create(elements), defaultCalcPointSettings),
                    3 => Project(uiApp, BoundaryElement.Create(elements, false), null, false, defaultCalcPointSettings, true), //Project onto cut plane
                    _ => false,
                };
            }
            else if (elements.All(e => BoundaryElement.IsInstance(e as ElementInfo)))
            {
                int e_result = RevitMessages.AccessNonExistentBoundaryCalcPointsAndAllowNew();
                return e_result switch
                {
                    1 => Add(uiApp, BoundaryElement.Create(elements, false), defaultCalcPointSettings),
                    2 => Add(uiApp, LineElement.Create(elements), defaultCalcPointSettings),
                    _ => false,
                };
            }
            else if (!elements.Any(e => BoundaryElement.IsInstance(e)) &&  !elements.Any(e => LineElement.IsInstance(e)))
            {
				if (RevitMessages.AccessNonExistentProjectedPointsAndAllowNew())
				{
					return ProjectOntoTop(uiApp, elements, false, ElumToolsSettingsType.ProjectionCalcPointsSettings);
				}
				else
				{
					return false;
				}
			}
            else
            {
                RevitMessages.AccessNonExistentCalcPoints(); //throw dialog and return false
                return false;
            }
        }
        else
        {
            // If any calc points already exist for the given elements, they are edited and no new
            // ones are offered.
            return AddOrEdit(uiApp, true, existing, defaultCalcPointSettings);
        }
    }

    /// <summary>Adds new or edits existing calc points for a set of boundary elements.</summary>
    /// <param name="uiApp">The instance of the Revit UIApplication.</param>
    /// <param name="boundaries">The boundaries.</param>
    /// <param name="defaultCalcPointSettings">The settings provider to use for new calc points</param>
    /// <returns>true if calc points are successfully added or edited, false to abort.</returns>
    public static bool Add(UIApplication uiApp, IEnumerable<BoundaryElement> boundaries, ElumToolsSettingsType defaultCalcPointSettings)
    {
        UIDocument uiDoc = uiApp.ActiveUIDocument;

        if (boundaries.IsNullOrEmptyValrefen())
        {
            return false;
        }
        else if (boundaries.Count() == 1)
        {
            // With a single boundary, the user chooses between editing its existing points and
            // adding new ones. With several boundaries, the user chooses between one instance per
            // boundary and one instance for all of them.
            BoundaryElement boundary = boundaries.First();
            List<CalcPointsDefinitionInstance> existing = boundary.CalcPointsDefinitions;
            return AddNewOrEditExisting(uiApp, existing, boundaries, null, defaultCalcPointSettings);

        }
        else
        {
            CalculateMultipleElementsMode? mode = RevitMessages.GetMultipleCalcPointsBoundariesMode(boundaries.Count());
            // A null mode, meaning the dialog was dismissed, falls through to the final return
            // false.
            switch (mode)
            {
                case CalculateMultipleElementsMode.Individually:
                    List<CalcPointsDefinitionInstance> m_instances = AddInstances(uiDoc.Document, boundaries, false, defaultCalcPointSettings);
                    return AddOrEdit(uiApp, false, m_instances, defaultCalcPointSettings);

                case CalculateMultipleElementsMode.Combined:
                    // In combined mode only the first boundary positions the family instance, but
                    // every boundary ends up in the definition's geometry.
                    CalcPointsDefinitionInstance m_instance = AddInstance(uiDoc.Document, boundaries,  null, false, defaultCalcPointSettings);
                    return AddOrEdit(uiApp, false, [m_instance], defaultCalcPointSettings);
            }
        }

        return false;
    }

    /// <summary>Adds new or edits existing calc points for a set of line elements.</summary>
    /// <param name="uiApp">The instance of the Revit UIApplication.</param>
    /// <param name="lines">The line elements.</param>
    /// <param name="defaultCalcPointSettings">The settings provider to use for new calc points</param>
    /// <returns>true if calc points are successfully added or edited, false to abort.</returns>
    public static bool Add(UIApplication uiApp, IEnumerable<LineElement> lines, ElumToolsSettingsType defaultCalcPointSettings)
    {
        if (lines.IsNullOrEmptyValrefen())
        {
            return false;
        }

        // Existing points from all lines are merged into one list, so the edit choice covers them
        // all.
        IEnumerable<CalcPointsDefinitionInstance> existing = lines.SelectMany(l => l.CalcPointsDefinitions);
        return AddNewOrEditExisting(uiApp, existing, null, lines, defaultCalcPointSettings);
    }

    /// <summary>Shows the calc points form to add or edit the specified calc points.</summary>
    /// <param name="uiApp">The Revit UIApplication.</param>
    /// <param name="editMode">The edit mode.</param>
    /// <param name="instances">The calc points definition instances.</param>
    /// <param name="defaultCalcPointSettings">The settings provider to use for new calc points</param>
    /// <returns>true if calc points have been successfully added or edited, false to cancel.</returns>
    public static bool AddOrEdit(UIApplication uiApp, bool editMode, IEnumerable<CalcPointsDefinitionInstance> instances, ElumToolsSettingsType defaultCalcPointSettings)
    {
        // Null entries are removed first, so a list containing only nulls returns false like an
        // empty one.
        instances = instances.WhereNotNullValrefen();
        if (instances.IsNullOrEmptyValrefen())
            return false;

        UIDocument doc = uiApp.ActiveUIDocument;
        if (instances.IsNullOrEmptyValrefen())
            return false;

        // filter out instances with invalid ids
        instances = CalcPointsDefinitionInstance.RemoveInstancesWithInvalidIds(doc.Document, [.. instances]);
        if (instances.Count() <= 0)
            return true;

        foreach (CalcPointsDefinitionInstance instance in instances)
        {
            // A failed level-hosted geometry update aborts the whole operation, even if earlier
            // instances in the list were already updated. The face-hosted update result is
            // ignored.
            if (!(instance.UpdateCalcPointsLevelHostedGeometry(false, true, null)))
                return false;
            instance.UpdateCalcPointsFaceHostedGeometry(false, true);

            //If it is a pure simple def we can remove a mask region if it exists
            if (instance.CalcPointsResults is null && instance.CalcPointsDefinition is SimpleDefinition)
            {
                instance.CalcPointsDefinition = instance.CalcPointsSimpleDefinition.WithGeometry(instance.CalcPointsSimpleDefinition.Geometry.WithMaskRegion(null));
            }
        }

        // The first remaining instance decides which form opens. Instances of the other definition
        // type are filtered out and not shown in this call.
        if (instances.First().CalcPointsDefinition is SimpleDefinition)
        {
            return ShowCalcPointsForm(doc, editMode, instances.Where(x => x.CalcPointsDefinition is SimpleDefinition));
        }
        else if (instances.First().CalcPointsDefinition is ProjectedDefinition)
        {
            return ShowProjectedCalcPointsForm(uiApp, editMode, instances.Where(x => x.CalcPointsDefinition is ProjectedDefinition), defaultCalcPointSettings);
        }
        else
        {
            return false;
        }
    }

    private static bool ShowCalcPointsForm(UIDocument doc, bool editMode, IEnumerable<CalcPointsDefinitionInstance> instances)
    {
        using (CalcPointsForm form = new CalcPointsForm(
            doc,
            instances,
            ProjectUnits.Length(doc.Document),
            ProjectUnits.Illuminance(doc.Document),
            ApplicationData.Settings.Calculation.CalcPoints.StatisticsVisibility,
            doc.ActiveGraphicalView.GetCalculationMode(),
            doc.ActiveGraphicalView.GetCalcPointsMetric(),
            doc.ActiveGraphicalView.GetLightComponent(),
            ApplicationData.GetHelpTopicProvider(GetHelpId(editMode, instances.First().IsFaceHosted)),
            ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.DefaultCalcPointsSettings)))
        {
            // The dialog returns Retry when the user needs to pick something in the model. The
            // form is closed, the pick runs against the document, its result is written back to
            // the form, and the form is shown again. The loop ends on any other result, so only OK
            // or Cancel (or any other non-Retry result) leaves it.
            DialogResult dr = DialogResult.Retry;
            while (dr == DialogResult.Retry)
            {
                // ShowDialog is called again on the same form instance, so values set by the
                // previous pick are still present when it reopens.
                dr = form.ShowDialog();
                if (dr == DialogResult.Retry)
                {
                    switch (form.SelectMode)
                    {
                        case CalcPointsForm.SelectionMode.Boundary:
                            {
                                List<ElementInfo> existing = form.SelectedBoundaryElements.EmptyIfNullValrefen().Select(b => b.Element).ToList();
                                // The previously selected boundaries are passed in so the
                                // selection starts from them instead of from nothing.
                                form.SelectedBoundaryElements = doc.SelectBoundaryElements(existing.Select(e => e.Element).ToList());
                                break;
                            }

                        case CalcPointsForm.SelectionMode.Line:
                            {
                                List<Element> existing = form.SelectedLineElements.EmptyIfNullValrefen().Select(b => b.Element).ToList();
                                form.SelectedLineElements = doc.SelectLineElements(existing);
                                break;
                            }

                        case CalcPointsForm.SelectionMode.MeterAimingDirection:
                        case CalcPointsForm.SelectionMode.GridDirAimingDirection:
                        case CalcPointsForm.SelectionMode.MaskingDirection:
                            {
                                // The three direction modes share one property, so the form must
                                // read SelectedMeterAimingParameter according to its own
                                // SelectMode.
                                form.SelectedMeterAimingParameter = doc.SelectDirection();
                                break;
                            }

                        case CalcPointsForm.SelectionMode.MeterAimingPoint:
                        case CalcPointsForm.SelectionMode.GridDirAimingPoint:
                        case CalcPointsForm.SelectionMode.MaskingPoint:
                            {
                                form.SelectedMeterAimingParameter = doc.SelectPoint();
                                break;
                            }
                        case CalcPointsForm.SelectionMode.BoundaryOrigin:
                            {
                                form.SelectedBoundaryOrigin = doc.SelectPoint();
                                break;
                            }
                        case CalcPointsForm.SelectionMode.MaskingElement:
                            {

                                // Mask elements are wrapped as ElementInfo only for the selection
                                // call and unwrapped back to raw elements afterwards.
                                IEnumerable<ElementInfo> masks = form.MaskElements.Select(e => new ElementInfo(e));
                                form.MaskElements = doc.SelectCalcPointMaskingElements([.. masks]).EmptyIfNullValrefen().Select(e => e.Element);
                                break;
                            }
                    }
                }
            }

            // Anything other than OK, including Abort or Ignore, counts as cancelling, and results
            // are not refreshed.
            if (dr != DialogResult.OK)
            {
                return false;
            }

            // Results are refreshed in every view that shows results, not only the active one,
            // because edited points may appear in several views.
            ViewResults.UpdateResultsAllViewsWithResults(doc.Document);
            return true;
        }
    }

    private static bool ShowProjectedCalcPointsForm(
        UIApplication uiApp,
        bool editMode,
        IEnumerable<CalcPointsDefinitionInstance> instances,
        ElumToolsSettingsType defaultCalcPointSettings)
    {
        UIDocument doc = uiApp.ActiveUIDocument;
        using (ProjectedCalcPointsForm form = new(
            uiApp,
            instances,
            ProjectUnits.Length(doc.Document),
            ProjectUnits.Illuminance(doc.Document),
            ApplicationData.Settings.Calculation.CalcPoints.StatisticsVisibility,
            doc.ActiveGraphicalView.GetCalculationMode(),
            doc.ActiveGraphicalView.GetCalcPointsMetric(),
            doc.ActiveGraphicalView.GetLightComponent(),
            ApplicationData.GetHelpTopicProvider(GetHelpId(editMode, false, defaultCalcPointSettings)),
            ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.DefaultCalcPointsSettings),
            defaultCalcPointSettings))
        {
            DialogResult dr = DialogResult.Retry;
            while (dr == DialogResult.Retry)
            {
                // This is checked before every ShowDialog call. If the form has already set
                // Cancel, for example during a pick step, the loop stops without reopening the
                // dialog.
                if(form.DialogResult == DialogResult.Cancel)
                {
                    return false;
                }
                dr = form.ShowDialog();
                if (dr == DialogResult.Retry)
                {
                    switch (form.SelectMode)
                    {
                        case CalcPointsForm.SelectionMode.Boundary:
                            {
                                List<ElementInfo> existing = form.SelectedBoundaryElements.EmptyIfNullValrefen().Select(b => b.Element).ToList();
                                // If the pick returns nothing, the previous boundary selection is
                                // kept instead of being cleared.
                                List<Element> boundaries = doc.SelectElements([.. existing.Select(e => e.Element)]);
                                if (!boundaries.IsNullOrEmptyValrefen())
                                {
                                    // Boundaries picked here are created with the flag set to
                                    // true, as in ProjectOntoTop, whereas Edit uses false.
                                    form.SelectedBoundaryElements = boundaries.Select(x => BoundaryElement.Create(new ElementInfo(x), true));
                                }

                                break;
                            }

                        case CalcPointsForm.SelectionMode.TargetElement:
                            {
                                // Target, exclude and mask lists are kept disjoint by
                                // UniqueLinkId. Picking an element in one list removes it from the
                                // other two, so the same element is never both a target and an
                                // exclude or mask.
                                List<ElementInfo> targets = [.. form.TargetElements.EmptyIfNullValrefen()];
                                form.TargetElements = doc.SelectProjectedCalcPointElements(targets).EmptyIfNullValrefen();
                                // UniqueLinkId is used instead of UniqueId so that elements from
                                // linked models compare correctly. The ids sequence is lazy and is
                                // re-read on each Contains call.
                                IEnumerable<string> ids = form.TargetElements.EmptyIfNullValrefen().Select(e => e.UniqueLinkId);
                                form.ExcludeElements = form.ExcludeElements.EmptyIfNullValrefen().Where(x => !ids.Contains(x.UniqueLinkId));
                                form.MaskElements = form.MaskElements.EmptyIfNullValrefen().Where(x => !ids.Contains(x.UniqueLinkId));
                                break;
                            }

                        case CalcPointsForm.SelectionMode.ExcludeElement:
                            {
                                List<ElementInfo> excludes = [.. form.ExcludeElements.EmptyIfNullValrefen()];
                                form.ExcludeElements = doc.SelectProjectedCalcPointElements(excludes).EmptyIfNullValrefen();
                                IEnumerable<string> ids = form.ExcludeElements.EmptyIfNullValrefen().Select(e => e.UniqueLinkId);
                                form.TargetElements = form.TargetElements.EmptyIfNullValrefen().Where(x => !ids.Contains(x.UniqueLinkId));
                                form.MaskElements = form.MaskElements.EmptyIfNullValrefen().Where(x => !ids.Contains(x.UniqueLinkId));
                                break;
                            }

                        case CalcPointsForm.SelectionMode.MaskingElement:
                            {
                                List<ElementInfo> masks = [.. form.MaskElements.EmptyIfNullValrefen()];
                                form.MaskElements = doc.SelectCalcPointMaskingElements(masks).EmptyIfNullValrefen();
                                IEnumerable<string> ids = form.MaskElements.EmptyIfNullValrefen().Select(e => e.UniqueLinkId);
                                form.TargetElements = form.TargetElements.EmptyIfNullValrefen().Where(x => !ids.Contains(x.UniqueLinkId));
                                form.ExcludeElements = form.ExcludeElements.EmptyIfNullValrefen().Where(x => !ids.Contains(x.UniqueLinkId));
                                break;
                            }

                        case CalcPointsForm.SelectionMode.MeterAimingDirection:
                        case CalcPointsForm.SelectionMode.GridDirAimingDirection:
                        case CalcPointsForm.SelectionMode.MaskingDirection:
                            {
                                form.SelectedMeterAimingParameter = doc.SelectDirection();
                                break;
                            }

                        case CalcPointsForm.SelectionMode.MeterAimingPoint:
                        case CalcPointsForm.SelectionMode.GridDirAimingPoint:
                        case CalcPointsForm.SelectionMode.MaskingPoint:
                            {
                                form.SelectedMeterAimingParameter = doc.SelectPoint();
                                break;
                            }
                        case CalcPointsForm.SelectionMode.BoundaryOrigin:
                            {
                                form.SelectedBoundaryOrigin = doc.SelectPoint();
                                break;
                            }
                    }
                }
            }

            if (dr != DialogResult.OK)
            {
                return false;
            }

            ViewResults.UpdateResultsAllViewsWithResults(doc.Document);
            return true;
        }
    }

    /// <summary>Projects calc points onto the specified target elements.</summary>
    /// <param name="uiApp">The instance of the Revit UIApplication.</param>
    /// <param name="boundaries">The boundaries. If boundaries is null or empty, nothing is projected.</param>
    /// <param name="targetElements">The target elements.</param>
    /// <param name="multipleIntersectionsEnabled">Specifies whether multiple projected results from a point are enabled.</param>
    /// <param name="defaultCalcPointSettings">The settings provider to use for new calc points.</param>
    /// <param name="transformToCutPlane">Specifies whether the projection region is moved to the active plan view's range offset.</param>
    /// <returns>true if the calc points were successfully projected, false to abort.</returns>
    public static bool Project(UIApplication uiApp, IEnumerable<BoundaryElement> boundaries, IEnumerable<Element> targetElements, bool multipleIntersectionsEnabled, ElumToolsSettingsType defaultCalcPointSettings,
        bool transformToCutPlane)
    {
        if (boundaries is null || boundaries.IsNullOrEmptyValrefen())
        {
            return false;
        }

        CalcPointsDefinitionInstance instance = AddInstance(uiApp.ActiveUIDocument.Document, boundaries, null, true, defaultCalcPointSettings, multipleIntersectionsEnabled, transformToCutPlane);
        if (!targetElements.IsNullOrEmptyValrefen()) //already given
        {
            ProjectedDefinition def = (ProjectedDefinition)instance.CalcPointsDefinition;
            instance.CalcPointsDefinition = def.WithOptions(def.Options.WithTargetIds(targetElements.Select(e => e.UniqueId).ToHashSet()));
        }

        bool result = AddOrEdit(uiApp, false, [instance], defaultCalcPointSettings);
        return result;
    }

    public static bool Project(UIApplication uiApp, CalcPointsDefinitionInstance instance, ElumToolsSettingsType defaultCalcPointSettings)
    {
        // The simple definition's name, id and layers are reused, so the projected definition
        // keeps its identity. The options start with no target, exclude or mask sets and with
        // multiple intersections off.
        ProjectedOptions options = new ProjectedOptions(null, null, null, GetDefaultProjectionRegionTransform(uiApp.ActiveUIDocument.Document), false, false, 0.0);
        instance.CalcPointsDefinition = new ProjectedDefinition(instance.CalcPointsSimpleDefinition.Name, instance.CalcPointsSimpleDefinition.Id, instance.CalcPointsSimpleDefinition.Layers, instance.CalcPointsSimpleDefinition, options);
        bool result = AddOrEdit(uiApp, false, new CalcPointsDefinitionInstance[] { instance }, defaultCalcPointSettings);
        return result;
    }

    /// <summary>
    /// Projects calc points onto the tops of the specified elements.
    /// </summary>
    /// <param name="uiApp">The instance of the Revit UIApplication.</param>
    /// <param name="elements">The elements.</param>
    /// <param name="multipleIntersectionsEnabled">Specifies whether multiple projected results from a point are enabled.</param>
    /// <param name="defaultCalcPointSettings">The settings provider to use for new calc points.</param>
    /// <returns>true if the calc points have been successfully projected, false to abort.</returns>
    public static bool ProjectOntoTop(UIApplication uiApp, IEnumerable<ElementInfo> elements, bool multipleIntersectionsEnabled, ElumToolsSettingsType defaultCalcPointSettings)
    {
        IEnumerable<BoundaryElement> boundaries = elements.Select(x => BoundaryElement.Create(x, true));
        // The elements serve both as the projection boundaries and as the targets, and the
        // cut-plane transform is not applied.
        return Project(uiApp, boundaries, elements.Select(e => e.Element), multipleIntersectionsEnabled, defaultCalcPointSettings, false);
    }

    private static bool AddNewOrEditExisting(UIApplication uiApp, IEnumerable<CalcPointsDefinitionInstance> existing, IEnumerable<BoundaryElement> boundaries, IEnumerable<LineElement> lines, ElumToolsSettingsType defaultCalcPointSettings)
    {
        // The dialog is labelled with the first boundary's name. When there are no boundaries, or
        // the first name is null, a fixed line-element label is used instead.
        string name = boundaries == null ? null : boundaries.First()?.Name;
        if (name == null)
        {
            name = "A least one line element";
        }

        // CommandLink1 edits the existing points and CommandLink2 adds a new instance. Any other
        // result cancels.
        TaskDialogResult result = RevitMessages.EditExistingCalcPoints(name, existing.Count());
        if (result == TaskDialogResult.CommandLink1)
        {
            return AddOrEdit(uiApp, true, existing, defaultCalcPointSettings);
        }
        else if (result == TaskDialogResult.CommandLink2)
        {
            // The new instance is built from the boundaries when there are any, and otherwise from
            // the lines, following the order used in AddInstance.
            CalcPointsDefinitionInstance instance = AddInstance(uiApp.ActiveUIDocument.Document, boundaries, lines, false, defaultCalcPointSettings);
            return AddOrEdit(uiApp, false, new CalcPointsDefinitionInstance[] { instance }, defaultCalcPointSettings);
        }

        return false;
    }

    /// <summary>
    /// Places new level hosted calc points instances for each boundary element in the collection.
    /// </summary>
    /// <param name="doc">The Revit document.</param>
    /// <param name="boundaries">The boundaries the calc points will represent.</param>
    /// <param name="projected">true for a projected calc points instance, false for a simple calc points instance.</param>
    /// <param name="defaultCalcPointSettings">The settings provider to use for new calc points.</param>
    /// <returns>
    /// The resulting calc points definition instances that could be created.
    /// </returns>
    private static List<CalcPointsDefinitionInstance> AddInstances(Document doc, IEnumerable<BoundaryElement> boundaries, bool projected, ElumToolsSettingsType defaultCalcPointSettings)
    {
        // All placements run in one transaction. Boundaries whose placement yields null are
        // dropped, so the result can be shorter than the input.
        List<CalcPointsDefinitionInstance> instances = RevitTransactionWrapper.InvokeTransaction(doc, () => boundaries.Select(b => AddInstance(doc, [b], null, projected, defaultCalcPointSettings)).WhereNotNullValrefen().ToList(), "Place multiple calc points instances.", "Could not place multiple calc points instances.");
        return instances;
    }

    /// <summary>
    /// Places a new level hosted calc points instances for a collection of boundary elements, or a single line.
    /// </summary>
    /// <param name="doc">The Revit document.</param>
    /// <param name="boundaries">The boundaries the calc points will represent.</param>
    /// <param name="lines">The lines.</param>
    /// <param name="projected">true for a projected calc points instance, false for a simple calc points instance.</param>
    /// <param name="defaultCalcPointSettings">The settings provider to use for new calc points.</param>
    /// <param name="multipleIntersectionsEnabled">Specifies whether multiple projected results from a point are enabled.</param>
    /// <param name="transformToCutPlane">Specifies whether the projection region is moved to the active plan view's range offset.</param>
    /// <returns>
    /// The resulting calc points definition instance, or null if the instance could not be created.
    /// </returns>
    private static CalcPointsDefinitionInstance AddInstance(
        Document doc,
        IEnumerable<BoundaryElement> boundaries,
        IEnumerable<LineElement> lines,
        bool projected,
        ElumToolsSettingsType defaultCalcPointSettings,
        bool multipleIntersectionsEnabled = false,
        bool transformToCutPlane = false)
    {
        FamilyInstance instance = null;
        TransactionFailureHandler handler = new TransactionFailureHandler();

        // Boundaries take precedence over lines. Only the first element of whichever set is used
        // is passed to placement. If both sets are empty, null is returned.
        if (!boundaries.IsNullOrEmptyValrefen())
        {
            instance = RevitTransactionWrapper.InvokeTransaction(doc, () => PlaceNewLevelHostedInstance(doc, boundaries.First(), doc.ActiveGraphicalView()), "Place single calc points instance.", "Could not place single calc points instance.", handler);
        }
        else if (!lines.IsNullOrEmptyValrefen())
        {
            instance = RevitTransactionWrapper.InvokeTransaction(doc, () => PlaceNewLevelHostedInstance(doc, lines.First(), doc.ActiveGraphicalView()), "Place single calc points instance.", "Could not place single calc points instance.", handler);
        }

        if (instance is null)
            return null;

        CalcPointsDefinitionInstance calcPointsInstance = CalcPointsDefinitionInstance.Create(instance);
        if (calcPointsInstance is null)
            return null;

        Definition definition;
        // A projected definition wraps the default simple definition. The cut-plane transform is
        // applied only when requested, and identity is used otherwise.
        if (projected)
        {
            definition = GetDefaultProjectedDefinition(doc.ActiveView.GetCalcPointsMetric(), transformToCutPlane ? GetDefaultProjectionRegionTransform(doc) : Transform3.Identity, multipleIntersectionsEnabled, defaultCalcPointSettings);
        }
        else
        {
            definition = CalcPointsForm.GetOrLoadDefaultSimpleDefinition(doc.ActiveView.GetCalcPointsMetric(), defaultCalcPointSettings);
        }

        // The id stored in the definition is the placed family instance's UniqueId, which ties the
        // definition to that element.
        definition = InitializeDefinition(definition, calcPointsInstance.Instance.UniqueId, boundaries, lines);
        calcPointsInstance.CalcPointsDefinition = definition;
        return calcPointsInstance;
    }

    private static Valrefen.Core.Transform3 GetDefaultProjectionRegionTransform(Document doc)
    {
        // Outside a plan view the default lift is 0.1 in document units. In a plan view it is the
        // offset of the top clip plane of the view range.
        double offset = 0.1;
        if (doc.ActiveView is ViewPlan viewPlan)
        {
            offset = viewPlan.GetViewRange().GetOffset(Autodesk.Revit.DB.PlanViewPlane.TopClipPlane);
        }

        // Only Z is shifted. For example, a top clip offset of 7.5 gives a translation of (0, 0,
        // 7.5).
        Valrefen.Core.Transform3 transform = Valrefen.Core.Transform3.CreateTranslation(new Valrefen.Core.Vector3(0.0, 0.0, offset));
        return transform;
    }


    /// <summary>Places a new level hosted calc points instance for the specified boundaries.</summary>
    /// <param name="doc">The Revit document.</param>
    /// <param name="boundary">The boundary.</param>
    /// <returns>The resulting calc points instance.</returns>
    public static FamilyInstance PlaceNewLevelHostedInstance(Document doc, BoundaryElement boundary)
    {
        return PlaceNewLevelHostedInstance(doc, boundary, null);
    }

    /// <summary>Places a new level hosted calc points instance for the specified boundaries.</summary>
    /// <param name="doc">The Revit document.</param>
    /// <param name="boundary">The boundary.</param>
    /// <param name="view">The view we are placing on. May be null, in which case only the boundary's level is used.</param>
    /// <returns>The resulting calc points instance.</returns>
    public static FamilyInstance PlaceNewLevelHostedInstance(Document doc, BoundaryElement boundary, View view)
    {
        Autodesk.Revit.DB.FamilySymbol symbol = doc.GetOrLoadCalcPointsSymbol(CalcPointsFamilyKind.LevelHostedMain);
        if (symbol is null)
            return null;

        //If we are in a 3d view and we can't place on the boundary level we should put these things, unhosted
        if (!(view is ViewPlan) && boundary.Element.Element is FilledRegion)
        {

            return doc.Create.NewFamilyInstance(boundary.InsertionPoint.ToXYZ(), symbol, Autodesk.Revit.DB.Structure.StructuralType.NonStructural);

        }
        else
        {
            // The boundary's level is preferred over the view's level. If neither exists, the
            // instance is placed without a level at the raw insertion point.
            Level level = boundary.Level ?? view?.GenLevel;
            if (level is null)
            {
                Valrefen.Core.Vector3 insertion = boundary.InsertionPoint;
                return doc.Create.NewFamilyInstance(insertion.ToXYZ(), symbol,
                    Autodesk.Revit.DB.Structure.StructuralType.NonStructural);
            }
            else
            {
                Valrefen.Core.Vector3 offset = CalcPointsFamilyInfo.get_NewLevelHostedInstanceLocationOffset(view);
                // Z is reset to 0 before the view-dependent offset is added, so the height comes
                // from the level and the offset rather than from the boundary. It is then checked
                // against the level's Z.
                Valrefen.Core.Vector3 insertion = boundary.InsertionPoint.WithZ(0.0) + offset;
                insertion = boundary.ValidatePointRelativeToLevelZ(insertion);
                return doc.Create.NewFamilyInstance(insertion.ToXYZ(), symbol, level, Autodesk.Revit.DB.Structure.StructuralType.NonStructural);
            }
        }
    }

    /// <summary>Places a new level hosted calc points instance for the specified boundaries.</summary>
    /// <param name="doc">The Revit document.</param>
    /// <param name="line">The line.</param>
    /// <param name="view">The view to place on, may be null as well</param>
    /// <returns>The resulting calc points instance.</returns>
    public static FamilyInstance PlaceNewLevelHostedInstance(Document doc, LineElement line, View view)
    {
        Autodesk.Revit.DB.FamilySymbol symbol = doc.GetOrLoadCalcPointsSymbol(CalcPointsFamilyKind.LevelHostedMain);
        if (symbol is null)
            return null;

        // A line that carries a boundary is placed exactly as that boundary would be.
        if (line.BoundaryElement != null)
        {
            return PlaceNewLevelHostedInstance(doc, line.BoundaryElement, view);
        }

        Level level = view?.GenLevel;
        Valrefen.Core.Vector3 insertion;

        if (level is null)
        {
            // Without a level, the first node of the first line is used as it is, including its Z.
            insertion = line.Lines.FirstOrDefault()?.Nodes.FirstOrDefault();
        }
        else
        {
            // With a level, the first node is flattened to Z = 0 and the view offset is added,
            // matching boundary placement.
            insertion = line.Lines.FirstOrDefault()?.Nodes.FirstOrDefault().WithZ(0.0);
            Valrefen.Core.Vector3 offset = CalcPointsFamilyInfo.get_NewLevelHostedInstanceLocationOffset(view);
            insertion += offset;
        }

        // Null here means the line element has no lines or no nodes, in which case nothing is
        // placed.
        if (insertion is null)
            return null;


        if (level is null)
            return doc.Create.NewFamilyInstance(insertion.ToXYZ(), symbol, Autodesk.Revit.DB.Structure.StructuralType.NonStructural);

        return doc.Create.NewFamilyInstance(insertion.ToXYZ(), symbol, level, Autodesk.Revit.DB.Structure.StructuralType.NonStructural);
    }

    private static ProjectedDefinition GetDefaultProjectedDefinition(Metric metric, Transform3 projectionTransform, bool multipleIntersectionsEnabled, ElumToolsSettingsType defaultCalcPointSettings)
    {
        SimpleDefinition definition = CalcPointsForm.GetOrLoadDefaultSimpleDefinition(metric, defaultCalcPointSettings);
        ProjectedOptions options = new ProjectedOptions(null, null, null, projectionTransform, multipleIntersectionsEnabled, false, 0.0);
        // Projected points default to three modes: peak horizontal illuminance, peak vertical
        // illuminance and maximum candela. Each flag is stored by its enum name.
        CalculationMode mode = CalculationMode.PeakHorizontalIlluminance | CalculationMode.PeakVerticalIlluminance | CalculationMode.MaximumCandela;
        IEnumerable<string> modes = mode.GetEnumFlags().Select(mode => mode.ToString());
        // The name and id are left empty here and filled in by InitializeDefinition.
        ProjectedDefinition calcPointsDefinition = new ProjectedDefinition(string.Empty, string.Empty, modes, definition, options);
        return calcPointsDefinition;
    }

    private static Definition InitializeDefinition(Definition definition, string id, IEnumerable<BoundaryElement> boundaries, IEnumerable<LineElement> lines)
    {
        boundaries = boundaries.EmptyIfNullValrefen();
        lines = lines.EmptyIfNullValrefen();

        IEnumerable<string> names = boundaries.Select(e => e.Name);
        if (!lines.IsNullOrEmptyValrefen())
            names = names.Concat(new string[] { "Lines" });
        // The name joins the boundary names and appends "Lines" when lines are present. For
        // example, boundaries "Office" and "Hall" with lines give "Office; Hall; Lines".
        string name = string.Join("; ", names);
        IEnumerable<Region3> regions = boundaries.Select(e => e.Boundary);
        SimpleGeometry geometry = new SimpleGeometry(regions, lines.SelectMany(e => e.Lines));

        if (definition is SimpleDefinition simple)
        {
            simple = simple.WithName(name).WithId(id).WithGeometry(geometry);
            return simple;
        }

        if (definition is ProjectedDefinition projected)
        {
            // Both the wrapped simple definition and the projected wrapper receive the name and
            // id, so the two stay consistent.
            projected = projected.WithSimpleDefinition(projected.SimpleDefinition.WithName(name).WithId(id).WithGeometry(geometry));
            projected = (ProjectedDefinition)projected.WithName(name);
            projected = (ProjectedDefinition)projected.WithId(id);
            return projected;
        }

        // Definition types other than these two are returned unchanged.
        return definition;
    }

    private static ElumToolsHelpId GetHelpId(bool editMode, bool faceMode, ElumToolsSettingsType defaultCalcPointSettings)
    {
        // The projection, facade and roadway settings each have their own help topic regardless of
        // mode. All other settings fall back to the edit or face-hosted choice.
        switch (defaultCalcPointSettings)
        {
            case ElumToolsSettingsType.ProjectionCalcPointsSettings:
                return ElumToolsHelpId.CalcPoints;
            case ElumToolsSettingsType.FacadeCalcPointsSettings:
                return ElumToolsHelpId.CalcPointsFacade;
            case ElumToolsSettingsType.RoadwayCalcPointsSettings:
                return ElumToolsHelpId.CalcPointsRoadway;
            default:
                return GetHelpId(editMode, faceMode);
        }
    }

    private static ElumToolsHelpId GetHelpId(bool editMode, bool faceMode)
    {
        // Edit mode takes precedence over face mode.
        if (editMode)
        {
            return ElumToolsHelpId.EditCalcPoints;
        }
        else if (faceMode)
        {
            return ElumToolsHelpId.AddCalcPointsFaceHosted;
        }
        else
        {
            return ElumToolsHelpId.AddCalcPoints;
        }
    }

    /// <summary>
    /// Initialize face hosted instances
    /// </summary>
    /// <param name="ids">The ids of the calc points elements.</param>
    /// <param name="doc">The Revit document.</param>
    /// <returns>The face hosted instances that could be initialized.</returns>
    public static List<CalcPointsDefinitionInstance> InitializeInstances(IEnumerable<ElementId> ids, Document doc)
    {
        var list = new List<CalcPointsDefinitionInstance>();
        foreach (var id in ids)
        {

            Element e = doc.GetElement(id);
            CalcPointsDefinitionInstance instance = CalcPointsDefinitionInstance.Create(e);
            if (instance is null)
            {
                continue;
            }

            // Orphaned instances are skipped, because the host element's name is read next.
            if (instance.IsOrphaned)
            {
                continue;
            }

            // Only instances on planar faces are returned. Ids that do not resolve to calc points,
            // and orphaned instances, are silently dropped.
            if (InitializeFaceHostedInstance(instance, e.UniqueId, instance.HostInfo.HostElement.Name))
            {
                list.Add(instance);
            }
        }
        return list;
    }

    private static bool InitializeFaceHostedInstance(CalcPointsDefinitionInstance instance, string id, string name)
    {
        // The default face-hosted settings are loaded before the face check, so they are loaded
        // even when the face later turns out to be non-planar.
        SimpleDefinition definition = CalcPointsForm.GetOrLoadDefaultSimpleDefinition(Valrefen.Revit.RevitExtensions.GetCalcPointsMetric(instance.Instance.Document.ActiveView), ElumToolsSettingsType.FaceHostedCalcPointsGrid);

        // If the host element is not a planar face, just leave the face hosted instance.
        if (!(instance.HostInfo.HostFace is Autodesk.Revit.DB.PlanarFace pf))
        {
            return false;
        }

        // The region is taken from the planar face outline, so the grid covers exactly that face.
        Region3 region = Valrefen.Revit.GeometryParser.CreateRegionFromPlanarFace(pf, pf.SurfaceMaterialId(instance.Instance.Document.Title));
        SimpleGeometry geometry = new SimpleGeometry(region);
        instance.CalcPointsDefinition = definition.WithName(name).WithId(id).WithGeometry(geometry);
        return true;
    }
}
