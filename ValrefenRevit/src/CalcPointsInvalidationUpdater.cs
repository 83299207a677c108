/*
 * Resets calculation results when the model changes in ways that affect them. Triggers fire on
 * geometry changes of spatial elements and filled regions, and on luminaire additions, deletions,
 * geometry changes and selected parameter changes. Each Execute rebuilds InvalidDependencies,
 * fills it from the added, deleted and modified ids, and passes it to
 * CalculationManager.InvalidateDependencies. Shared-parameter triggers need a sample element from
 * the document to resolve the parameter, so they are registered only when the document already
 * holds one.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Valrefen.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class CalcPointsInvalidationUpdater : ElumToolsUpdater
{
    /// <summary>
    /// Accumulator for one Execute pass: replaced with a new list before the Handle methods run,
    /// then appended to by them. It is not de-duplicated, so an element can appear more than once,
    /// for example a room modified in the same change that adds a luminaire inside it.
    /// </summary>
    private List<ElumToolsElementId> InvalidDependencies;

    /// <summary>
    /// Called from the base class after this updater's existing triggers for the document are
    /// removed, so every call rebuilds the full trigger set.
    /// </summary>
    public override void AddTriggers(Document doc)
    {
        AddSpatialElementTrigger();
        AddFilledRegionTrigger();
        AddLuminaireTriggers(doc);
    }

    private void AddSpatialElementTrigger()
    {
        UpdaterRegistry.AddTrigger(
            UpdaterId,
            new ElementClassFilter(typeof(SpatialElement)),
            Element.GetChangeTypeGeometry()
        );
    }

    private void AddFilledRegionTrigger()
    {
        UpdaterRegistry.AddTrigger(
            UpdaterId,
            new ElementClassFilter(typeof(FilledRegion)),
            Element.GetChangeTypeGeometry()
        );
    }


    /// <summary>
    /// One category filter matches every lighting fixture element, with separate triggers for
    /// addition, deletion and geometry change so that each kind of change reaches Execute.
    /// </summary>
    private void AddLuminaireTriggers(Document doc)
    {
        var luminaireFilter = new ElementCategoryFilter(BuiltInCategory.OST_LightingFixtures);

        UpdaterRegistry.AddTrigger(UpdaterId, luminaireFilter, Element.GetChangeTypeElementAddition());
        UpdaterRegistry.AddTrigger(UpdaterId, luminaireFilter, Element.GetChangeTypeElementDeletion());
        UpdaterRegistry.AddTrigger(UpdaterId, luminaireFilter, Element.GetChangeTypeGeometry());

        AddLuminaireInstanceParameterTriggers(doc);
        AddLuminaireSymbolParameterTriggers(doc);
        AddLightLossFactorTriggers();
    }


    /// <summary>
    /// A shared-parameter trigger needs a Parameter taken from a real element, so the first
    /// instance that passes IsLuminaireFamilyInstance serves as the template. If the document has
    /// no such instance, no instance-parameter triggers are added until the triggers are rebuilt.
    /// </summary>
    private void AddLuminaireInstanceParameterTriggers(Document doc)
    {
        LuminaireFamilyInstance instance = null;
        using (var collector = new FilteredElementCollector(doc))
        {
            collector.OfClass(typeof(FamilyInstance)).OfCategory(BuiltInCategory.OST_LightingFixtures);
            // The cast in the loop holds because the collector is already limited to the
            // FamilyInstance class.
            foreach (FamilyInstance j in collector)
            {
                if (LuminaireFamilyInstance.IsLuminaireFamilyInstance(j))
                {
                    instance = new LuminaireFamilyInstance(j);
                    break;
                }
            }
        }

        if (instance != null)
        {
            var filter = new ElementCategoryFilter(BuiltInCategory.OST_LightingFixtures);

            AddTrigger(filter, instance.Instance, SharedParameter.LuminaireInstanceSwitchOn);
            AddTrigger(filter, instance.Instance, SharedParameter.LuminaireInstanceDimming);
            AddTrigger(filter, instance.Instance, SharedParameter.LuminaireInstanceEmergency);
            AddTrigger(filter, instance.Instance, SharedParameter.LuminaireInstanceEmergencyOutputFactor);
        }
    }


    /// <summary>
    /// Same template approach for type parameters, but the first lighting-fixture FamilySymbol is
    /// taken without checking IsLuminaireFamilySymbol; with no symbol in the document these
    /// triggers are skipped.
    /// </summary>
    private void AddLuminaireSymbolParameterTriggers(Document doc)
    {
        FamilySymbol symbol = null;
        using (var collector = new FilteredElementCollector(doc))
        {
            collector.OfCategory(BuiltInCategory.OST_LightingFixtures).OfClass(typeof(FamilySymbol));
            symbol = collector.FirstOrDefault() as FamilySymbol;
        }

        if (symbol != null)
        {
            var filter = new ElementCategoryFilter(BuiltInCategory.OST_LightingFixtures);

            AddTrigger(filter, symbol, SharedParameter.LuminaireEmergency);
            AddTrigger(filter, symbol, SharedParameter.LuminaireEmergencyOutputFactor);
            AddTrigger(filter, symbol, SharedParameter.LuminaireLampLumens);
            AddTrigger(filter, symbol, SharedParameter.LuminaireLuminousBoxLength);
            AddTrigger(filter, symbol, SharedParameter.LuminaireLuminousBoxWidth);
            AddTrigger(filter, symbol, SharedParameter.LuminaireLuminousBoxHeight);
        }
    }

    /// <summary>
    /// Built-in parameters need no template element, so these triggers are always registered. Each
    /// raw number is cast to BuiltInParameter and wrapped in an ElementId by the base AddTrigger
    /// overload.
    /// </summary>
    private void AddLightLossFactorTriggers()
    {
        var filter = new ElementCategoryFilter(BuiltInCategory.OST_LightingFixtures);

        AddTrigger(filter, (BuiltInParameter)(-1114217));
        AddTrigger(filter, (BuiltInParameter)(-1150137));
        AddTrigger(filter, (BuiltInParameter)(-1150109));
        AddTrigger(filter, (BuiltInParameter)(-1150110));
        AddTrigger(filter, (BuiltInParameter)(-1114218));
        AddTrigger(filter, (BuiltInParameter)(-1150112));
        AddTrigger(filter, (BuiltInParameter)(-1150113));
        AddTrigger(filter, (BuiltInParameter)(-1150114));
        AddTrigger(filter, (BuiltInParameter)(-1150115));
    }

    /// <summary>
    /// Returns early, without touching the dependency list, when invalidation is suppressed, the
    /// setting is disabled, or the document is not initialized.
    /// </summary>
    protected override void Execute(UpdaterData data)
    {
        try
        {
            if (CalculationManager.SuppressInvalidation) return;
            if (ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.Enabled == false) return;

            var doc = data.GetDocument();
            if (RevitExtensions.ElumToolsInitialized(doc) == false) return;

            // Starts a fresh list so that ids from an earlier pass are not invalidated again.
            InvalidDependencies = new List<ElumToolsElementId>();

            HandleAdditions(doc, data.GetAddedElementIds());
            HandleDeletions(doc, data.GetDeletedElementIds());
            HandleModifications(doc, data.GetModifiedElementIds());

            var manager = new CalculationManager(doc);
            manager.InvalidateDependencies(InvalidDependencies);
        }
        catch (Exception ex)
        {
            ex.Log("CalcPoints invalidation updater failed.");
        }
    }

    /// <summary>
    /// Each modified element is added at most once, because every match continues the loop.
    /// Elements that are not a spatial element, filled region, luminaire instance or luminaire
    /// symbol are ignored.
    /// </summary>
    private void HandleModifications(Document doc, IEnumerable<ElementId> ids)
    {
        foreach (var id in ids)
        {
            var ei = doc.GetElement(id);
            if (ei is SpatialElement)
            {
                InvalidDependencies.Add(new ElumToolsElementId(ei));
                continue;
            }
            if (ei is FilledRegion)
            {
                InvalidDependencies.Add(new ElumToolsElementId(ei));
                continue;
            }
            if (LuminaireFamilyInstance.IsLuminaireFamilyInstance(ei))
            {
                InvalidDependencies.Add(new ElumToolsElementId(ei));
                continue;
            }
            if (LuminaireFamilySymbol.IsLuminaireFamilySymbol(ei))
            {
                InvalidDependencies.Add(new ElumToolsElementId(ei));
                continue;
            }
        }
    }

    /// <summary>
    /// A newly added luminaire is not itself recorded. Instead, the rooms and spaces that contain
    /// it are recorded, because their results change. Added elements that are not luminaire
    /// instances are ignored.
    /// </summary>
    private void HandleAdditions(Document doc, IEnumerable<ElementId> ids)
    {
        foreach (var id in ids)
        {
            var e = doc.GetElement(id);
            if (LuminaireFamilyInstance.IsLuminaireFamilyInstance(e))
            {
                var lum = new LuminaireFamilyInstance(e);
                InvalidateSpatialElements(doc, lum.Instance);
                continue;
            }
        }
    }

    /// <summary>
    /// Deleted elements can no longer be fetched with GetElement, so each id is recorded directly
    /// through the ElementId constructor without any type check.
    /// </summary>
    private void HandleDeletions(Document doc, IEnumerable<ElementId> ids)
    {
        foreach (var id in ids)
        {
            InvalidDependencies.Add(new ElumToolsElementId(id));
        }
    }


    /// <summary>
    /// Checks every phase in which the fixture is Existing or New. For example, a fixture that is
    /// New in one phase and Existing in the next records its room and its space once for each of
    /// those phases, so the same room can be recorded twice. A phase with no room or no space adds
    /// nothing.
    /// </summary>
    private void InvalidateSpatialElements(Document doc, FamilyInstance instance)
    {
        foreach (Phase phase in doc.Phases)
        {
            var status = instance.GetPhaseStatus(phase.Id);
            if (status == ElementOnPhaseStatus.Existing ||
                status == ElementOnPhaseStatus.New)
            {
                Room room = instance.get_Room(phase);
                if (room != null) InvalidDependencies.Add(new ElumToolsElementId(room));

                var space = instance.get_Space(phase);
                if (space != null) InvalidDependencies.Add(new ElumToolsElementId(space));
            }
        }
    }

    public override ChangePriority UpdaterChangePriority => (ChangePriority)7;

    /// <summary>
    /// Combined with the add-in id to form UpdaterId, so it must stay constant for the updater to
    /// be recognised across sessions.
    /// </summary>
    public override Guid UpdaterGuid => Guid.Parse("BE922D08-904B-4380-812A-094527E9361D");

    public override string UpdaterInfo => "Invalidates (resets) calculation results when significant changes are made to the model.";

    /// <summary>
    /// Passed as the isOptional flag to UpdaterRegistry.RegisterUpdater.
    /// </summary>
    public override bool UpdaterIsOptional => true;

    public override string UpdaterName => "Calc Points Invalidation";
}
