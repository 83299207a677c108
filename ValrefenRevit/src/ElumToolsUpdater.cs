/*
 * Adapts Revit's IUpdater to subclasses, which supply the name, GUID, info text, priority,
 * optional flag, triggers and Execute. Register first registers the updater with UpdaterRegistry
 * and then replaces its triggers for the document. Revit's calls to IUpdater.Execute are routed
 * through ExecuteUpdater, which skips documents that are not initialized and logs any exception
 * instead of letting it escape. UpdaterId is built once, from the add-in id and UpdaterGuid.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using System;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public abstract class ElumToolsUpdater : IUpdater
{
    public abstract string UpdaterName { get; }

    public abstract Guid UpdaterGuid { get; }

    public abstract string UpdaterInfo { get; }

    public abstract ChangePriority UpdaterChangePriority { get; }

    public abstract bool UpdaterIsOptional { get; }


    public abstract void AddTriggers(Document doc);

    protected abstract void Execute(UpdaterData data);




    public string GetUpdaterName() => UpdaterName;

    public UpdaterId GetUpdaterId() => UpdaterId;

    public string GetAdditionalInformation() => UpdaterInfo;

    public ChangePriority GetChangePriority() => UpdaterChangePriority;



    private UpdaterId _UpdaterId;

    /// <summary>
    /// Created on first access and cached afterwards, so UpdaterGuid must return the same value
    /// every time.
    /// </summary>
    public UpdaterId UpdaterId => _UpdaterId ??= new UpdaterId(new AddInId(new Guid(ApplicationData.RevitAddInId)), UpdaterGuid);




    public static void RegisterUpdater(Document doc, ElumToolsUpdater updater)
    {
        updater.Register(doc);
    }

    public void Register(Document doc)
    {
        // Registration comes first because UpdaterRegistry accepts triggers only for an updater
        // that is already registered.
        RegisterUpdater(doc);
        AddUpdaterTriggers(doc);
    }

    private void RegisterUpdater(Document doc)
    {
        try
        {
            UpdaterRegistry.RegisterUpdater(this, doc, UpdaterIsOptional);
        }
        catch (Exception ex)
        {
            // Registering again, for example for a second document, throws an exception. That case
            // is recognised when the lowercased message contains all three words, and it is
            // ignored; any other failure is logged.
            var message = ex.Message.ToLower();
            if (message.Contains("updater") && message.Contains("already") && message.Contains("registered")) return;
            ex.Log("Could not register updater:  " + UpdaterName);
        }
    }

    private void AddUpdaterTriggers(Document doc)
    {
        try
        {
            // Removing this updater's triggers for the document first keeps a repeated Register
            // from stacking duplicate triggers.
            UpdaterRegistry.RemoveDocumentTriggers(UpdaterId, doc);
            AddTriggers(doc);
        }
        catch (Exception ex)
        {
            ex.Log("Could not add triggers to updater:  " + UpdaterName);
        }
    }


    public static void UnregisterUpdater(ElumToolsUpdater updater)
    {
        updater.Unregister();
    }

    private void Unregister()
    {
        try
        {
            UpdaterRegistry.UnregisterUpdater(UpdaterId);
        }
        catch (Exception ex)
        {
            ex.Log("Could not unregister updater:  " + UpdaterName);
        }
    }

    public bool IsUpdaterRegistered(ElumToolsUpdater updater) => updater.IsRegistered();

    private bool IsRegistered() => UpdaterRegistry.IsUpdaterRegistered(UpdaterId);





    /// <summary>
    /// Null ids and InvalidElementId are skipped, so an unresolved parameter adds no trigger.
    /// </summary>
    protected void AddTrigger(ElementFilter filter, ElementId parameterId)
    {
        if (parameterId != null && parameterId != ElementId.InvalidElementId)
        {
            UpdaterRegistry.AddTrigger(UpdaterId, filter, Element.GetChangeTypeParameter(parameterId));
        }
    }

    /// <summary>
    /// A null parameter adds nothing, which is what happens when the shared-parameter lookup on the
    /// template element returns null.
    /// </summary>
    protected void AddTrigger(ElementFilter filter, Parameter parameter)
    {
        if (parameter != null)
        {
            UpdaterRegistry.AddTrigger(UpdaterId, filter, Element.GetChangeTypeParameter(parameter));
        }
    }

    protected void AddTrigger(ElementFilter filter, Element element, SharedParameter parameter)
    {
        AddTrigger(filter, element.SharedParameter(parameter, false));
    }

    protected void AddTrigger(ElementFilter filter, BuiltInParameter parameter)
    {
        AddTrigger(filter, new ElementId(parameter));
    }


    /// <summary>
    /// Catches all exceptions, so a failing subclass Execute is logged and the model change
    /// proceeds.
    /// </summary>
    private void ExecuteUpdater(UpdaterData data)
    {
        try
        {
            var doc = data.GetDocument();
            if (doc.ElumToolsInitialized() == false) return;
            Execute(data);
        }
        catch (Exception ex)
        {
            ex.Log("Could not execute updater:  " + UpdaterName);
        }
    }

    void IUpdater.Execute(UpdaterData data) => ExecuteUpdater(data);
}
