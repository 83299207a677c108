/*
 * Keeps calc point names in step with the names of the elements that bound them. Triggers fire on
 * room name or number changes of spatial elements, on the RegionName shared parameter of filled
 * regions, and on 3D view names. Execute renames the definitions that reference a modified
 * boundary element and have SyncName enabled. It then removes orphaned calculations and renderings
 * and asks CalculationManager to sync the name of each modified id.
 */
using Autodesk.Revit.DB;
using System;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class CalculationElementUpdater : ElumToolsUpdater
{
    public override string UpdaterName => "Calc Point Element Parameters";

    public override Guid UpdaterGuid => Guid.Parse("EBEB600D-7C7A-4268-A3CB-2FB9FC6E54BF");

    public override string UpdaterInfo => "Keeps Calc Point name in sync with boundary element name.";

    public override ChangePriority UpdaterChangePriority => (ChangePriority)7;

    public override bool UpdaterIsOptional => true;

    public override void AddTriggers(Document doc)
    {
        AddSpatialElementTrigger();
        AddFilledRegionTrigger(doc);
        AddViewTrigger();
    }

    private void AddSpatialElementTrigger()
    {
        var filter = new ElementClassFilter(typeof(SpatialElement));

        AddTrigger(filter, BuiltInParameter.ROOM_NAME);
        AddTrigger(filter, BuiltInParameter.ROOM_NUMBER);
    }

    /// <summary>
    /// Uses the first filled region in the document as the template for resolving the shared
    /// parameter; with none, the RegionName trigger is not registered.
    /// </summary>
    private void AddFilledRegionTrigger(Document doc)
    {
        FilledRegion symbol = null;
        using (var collector = new FilteredElementCollector(doc))
        {
            collector.OfCategory(BuiltInCategory.OST_DetailComponents).OfClass(typeof(FilledRegion));
            symbol = collector.FirstOrDefault() as FilledRegion;
        }

        if (symbol != null)
        {
            var filter = new ElementClassFilter(typeof(FilledRegion));
            AddTrigger(filter, symbol, SharedParameter.RegionName);
        }
    }

    private void AddViewTrigger()
    {
        var filter = new ElementClassFilter(typeof(View3D));

        AddTrigger(filter, BuiltInParameter.VIEW_NAME);
    }

    protected override void Execute(UpdaterData data)
    {
        var doc = data.GetDocument();
        var ids = doc.GetCalcPointsDefinitions();
        // A HashSet makes the later Contains checks constant time and removes duplicate ids.
        var cpElementIds = data.GetModifiedElementIds().ToHashSet();
        var elements = doc.GetElementsFromIds(cpElementIds).Select(e => new ElementInfo(e));
        var modifiedBoundaryIds = elements.Where(x => BoundaryElement.IsInstance(x)).Select(y => y.Element.Id).ToHashSet();

        foreach (var id in ids)
        {
            // Skips definitions with no association to a changed boundary element. For example, if
            // only room A was renamed, a definition bounded by rooms B and C is left unchanged.
            if (id.AssociatedBoundaryElements.Select(x => x.Element.Element.Id).Any(x => modifiedBoundaryIds.Contains(x)) == false) continue;
            if (id.CalcPointsSimpleDefinition.Options.SyncName == false) continue;
            id.SyncName();
        }

        var manager = new CalculationManager(doc);
        // Runs on every pass, even when no definition was renamed.
        manager.DeleteOrphanedCalculationsAndRenderings();

        // Every modified id is passed here, including ids that are not boundary elements.
        foreach (var id in cpElementIds)
        {
            manager.SyncName(id);
        }
    }
}
