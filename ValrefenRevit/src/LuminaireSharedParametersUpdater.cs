/*
 * Keeps luminaire shared parameters valid on both family types and instances. Triggers fire on
 * instance additions and on selected type and instance parameters. Those parameters are resolved
 * from the first luminaire symbol or instance in the document. Execute runs through the added ids
 * and then the modified ids, and passes each to ValidateSharedParameters, which dispatches to the
 * instance wrapper or the symbol wrapper.
 */
using Autodesk.Revit.DB;
using System;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class LuminaireSharedParametersUpdater : ElumToolsUpdater
{
    public override void AddTriggers(Document doc)
    {
        AddLuminaireSymbolParameterTriggers(doc);
        AddLuminaireInstanceParameterTriggers(doc);
    }

    /// <summary>
    /// The first lighting-fixture FamilySymbol is the template for resolving shared parameters.
    /// Because the whole block depends on it, the built-in parameter trigger is also registered
    /// only when the document contains such a symbol.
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

            AddTrigger(filter, (BuiltInParameter)(-1150108));
            AddTrigger(filter, symbol, SharedParameter.LuminaireColorOutputFactor);
            AddTrigger(filter, symbol, SharedParameter.LuminaireColorOutputFactorOverride);
        }
    }

    private void AddLuminaireInstanceParameterTriggers(Document doc)
    {
        // The first instance that passes IsLuminaireFamilyInstance is the template. The cast in
        // the loop holds because the collector is limited to FamilyInstance.
        LuminaireFamilyInstance instance = null;
        using (var collector = new FilteredElementCollector(doc))
        {
            collector.OfClass(typeof(FamilyInstance)).OfCategory(BuiltInCategory.OST_LightingFixtures);
            foreach (FamilyInstance j in collector)
            {
                if (LuminaireFamilyInstance.IsLuminaireFamilyInstance(j))
                {
                    instance = new LuminaireFamilyInstance(j);
                    break;
                }
            }
        }

        var additionFilter = new ElementCategoryFilter(BuiltInCategory.OST_LightingFixtures);
        // The addition trigger does not depend on an instance template, so it is registered even
        // when the document has no luminaire instance yet.
        UpdaterRegistry.AddTrigger(UpdaterId, additionFilter, Element.GetChangeTypeElementAddition());

        // With no luminaire instance in the document, only the addition trigger above is active
        // for instances.
        if (instance != null)
        {
            var filter = new ElementCategoryFilter(BuiltInCategory.OST_LightingFixtures);
            AddTrigger(filter, instance.Instance, SharedParameter.LuminaireInstanceSwitchOn);
            AddTrigger(filter, instance.Instance, SharedParameter.LuminaireInstanceDimming);
            AddTrigger(filter, instance.Instance, SharedParameter.LuminaireInstanceEmergency);
            AddTrigger(filter, instance.Instance, SharedParameter.LuminaireInstanceEmergencyOutputFactor);
        }
    }

    public override ChangePriority UpdaterChangePriority => (ChangePriority)9;

    public override Guid UpdaterGuid => Guid.Parse("536FEECE-6497-4ABE-A6BA-5BAF63FF1F3C");

    public override string UpdaterInfo => "Initializes and keeps luminaire instance parameters up to date.";

    public override bool UpdaterIsOptional => true;

    public override string UpdaterName => "Luminaire Family Instance Shared Parameters";

    /// <summary>
    /// Added and modified ids go through the same validation. An element reported in both lists is
    /// validated twice.
    /// </summary>
    protected override void Execute(UpdaterData data)
    {
        var doc = data.GetDocument();

        foreach (var id in data.GetAddedElementIds())
        {
            var e = doc.GetElement(id);
            ValidateSharedParameters(e);
        }

        foreach (var id in data.GetModifiedElementIds())
        {
            var e = doc.GetElement(id);
            ValidateSharedParameters(e);
        }
    }

    /// <summary>
    /// The instance check runs first and returns, so an element is validated as an instance or as a
    /// symbol, never as both. Elements matching neither check are ignored.
    /// </summary>
    private void ValidateSharedParameters(Element element)
    {
        if (LuminaireFamilyInstance.IsLuminaireFamilyInstance(element))
        {
            var li = new LuminaireFamilyInstance(element);
            li.ValidateSharedParameters();
            return;
        }
        if (LuminaireFamilySymbol.IsLuminaireFamilySymbol(element))
        {
            var ls = new LuminaireFamilySymbol(element);
            ls.ValidateSharedParameters();
            return;
        }
    }
}
