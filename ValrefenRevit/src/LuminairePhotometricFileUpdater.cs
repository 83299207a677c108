/*
 * Refreshes luminaire type data when a photometric file changes. Triggers fire on any change to,
 * or addition of, a lighting-fixture family type. Execute passes each added or modified element to
 * UpdatePhotometry, which acts only on luminaire family symbols whose PhotometricFileChanged flag
 * is set.
 */
using Autodesk.Revit.DB;
using System;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class LuminairePhotometricFileUpdater : ElumToolsUpdater
{
    public override void AddTriggers(Document doc)
    {
        // Both conditions must hold, so lighting-fixture instances and family types of other
        // categories do not fire the trigger.
        var and = new LogicalAndFilter(
            new ElementCategoryFilter(BuiltInCategory.OST_LightingFixtures),
            new ElementClassFilter(typeof(FamilySymbol))
            );
        UpdaterRegistry.AddTrigger(UpdaterId, and, Element.GetChangeTypeAny());
        // Registered alongside the any-change trigger so that newly loaded types also reach
        // Execute through GetAddedElementIds.
        UpdaterRegistry.AddTrigger(UpdaterId, and, Element.GetChangeTypeElementAddition());
    }

    protected override void Execute(UpdaterData data)
    {
        var doc = data.GetDocument();
        foreach (var id in data.GetAddedElementIds())
        {
            var e = doc.GetElement(id);
            UpdatePhotometry(e);
        }

        foreach (var id in data.GetModifiedElementIds())
        {
            var e = doc.GetElement(id);
            UpdatePhotometry(e);
        }
    }

    private void UpdatePhotometry(Element element)
    {
        // Elements that are not luminaire family symbols are ignored.
        if (LuminaireFamilySymbol.IsLuminaireFamilySymbol(element))
        {
            var ls = new LuminaireFamilySymbol(element);
            // The update runs only when the symbol reports a changed file, so ordinary edits to
            // the type cause no photometry work.
            if (ls.PhotometricFileChanged) ls.UpdatePhotometry();
        }
    }

    public override ChangePriority UpdaterChangePriority => (ChangePriority)6;

    public override Guid UpdaterGuid => Guid.Parse("4CAEBCA8-17E1-4BDD-8720-4AB1D7EC676A");

    public override string UpdaterInfo => "Keeps luminaire type parameters up to date when new photometric files are loaded.";

    public override bool UpdaterIsOptional => true;

    public override string UpdaterName => "Luminaire Photometric File ";
}
