/*
 * Runs Revit external commands through a fixed pipeline before handing control to a subclass's
 * parameterless Execute. Revit's call first gathers the application, active document, loaded
 * links, view phase, project settings and selection into protected properties; project-only
 * commands in manual transaction mode then run inside one transaction group. Next come a one-time
 * usage-reporting prompt, the license check, the active-view check and document validation, any of
 * which can cancel. Subclasses steer both this pipeline and ribbon availability through the
 * abstract requirement properties, and every run ends by clearing the shared command cache and
 * refreshing the UI.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using System.ComponentModel;
using System;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;
using Valrefen.UI;
using TaskDialog = Autodesk.Revit.UI.TaskDialog;
using TaskDialogResult = Autodesk.Revit.UI.TaskDialogResult;
namespace ElumTools;

[SupportedOSPlatform("windows")]
public abstract class ElumToolsCommand : IExternalCommand, IExternalCommandAvailability
{
    /// <summary>
    /// Requirement flags fixed by each command family; the run pipeline and IsCommandAvailable both
    /// read them, so one change affects both execution and whether the button is enabled.
    /// </summary>
    protected abstract bool RequiresLicense { get; }
    protected abstract bool RequiresInitializedDocument { get; }
    protected abstract bool RequiresValidatedDocument { get; }
    protected abstract bool RequiresActiveGraphicalView { get; }
    protected abstract ElumToolsCommandAvailability CommandAvailablity { get; }
    /// <summary>
    /// The subclass's work, called only after every check passes; whatever it leaves in
    /// CommandMessage is handed back to Revit as the message.
    /// </summary>
    public abstract Result Execute();
    protected Application App { get; set; }
    protected UIApplication UIApp { get; set; }
    protected Document? Doc { get; set; }
    protected UIDocument? UIDoc { get; set; }
    protected List<ElementInfo> SelectedElements { get; set; }
    protected View? ActiveCommandView => Doc?.ActiveGraphicalViewDocOrUIDoc(UIDoc);
    /// <summary>
    /// The Safe accessors turn a missing document, UI document or view into an
    /// InvalidOperationException instead of a null dereference inside the subclass.
    /// </summary>
    protected Document SafeDoc => Doc ?? throw new InvalidOperationException("Document not initialized. Command cannot proceed.");
    protected UIDocument SafeUIDoc => UIDoc ?? throw new InvalidOperationException("UIDocument not initialized. Command cannot proceed.");
    protected View SafeActiveView => ActiveCommandView ?? throw new InvalidOperationException("No active graphical view available. Command cannot proceed.");
    protected Phase? Phase { get; set; }

    protected Valrefen.Core.Units IlluminanceDisplayUnits { get; set; }
    protected ProjectSettings ProjectSettings { get; set; }
    protected List<LinkedDocumentInfo> Links { get; set; }
    protected ExternalCommandData CommandData { get; set; }

    protected string CommandMessage { get; set; }
    protected ElementSet CommandElements { get; set; }

    protected bool ManualTransactionMode
    {
        get
        {
            // Reads the Transaction attribute of the concrete command type, not of this base, so
            // each concrete subclass must carry one.
            var tAttr = (TransactionAttribute)Attribute.GetCustomAttribute(GetType(), typeof(TransactionAttribute)) !;
            return tAttr.Mode == TransactionMode.Manual;
        }
    }
    Result IExternalCommand.Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
    {
        return Execute(commandData, ref message, elements);
    }
    private Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
    {
        try
        {
            return ExecuteTransaction(commandData, ref message, elements);
        }
        catch (Exception)
        {
            // Exceptions pass to Revit unchanged; the finally block still runs first.
            throw;
        }
        finally
        {
            // Cleared after every run, failed ones included, so data cached during this run does
            // not reach the next command.
            ElumToolsCommandCache.Clear();
            if (Doc != null || UIDoc != null)
            {
                try
                {
                    // A refresh error is swallowed so it cannot replace the command's result or
                    // its exception.
                    ElumToolsApplication.RefreshUI(Doc, UIDoc);
                }
                catch (Exception )
                {                    
                }
                
            }
        }
    }
    private Result ExecuteTransaction(ExternalCommandData commandData, ref string message, ElementSet elements)
    {
        InitializeCommandData(commandData);
        // Exact equality, not HasFlag: only commands enabled solely for project documents, in
        // manual transaction mode, get the group; a combined availability such as NoDocument |
        // ProjectDocument runs without one.
        if(CommandAvailablity == ElumToolsCommandAvailability.ProjectDocument && ManualTransactionMode)
        {
            using (var transactionGroup = new TransactionGroup(Doc, GetType().Name))
            {
                if (transactionGroup.Start() != TransactionStatus.Started)
                    return Result.Cancelled;
                var result = ExecuteInternal(ref message, elements);
                if (result == Result.Succeeded)
                {
                    // Assimilate merges the inner transactions into one undo entry; if it does not
                    // commit, the run reports Cancelled even though the body succeeded.
                    if (transactionGroup.Assimilate() == TransactionStatus.Committed)
                    {
                        return Result.Succeeded;
                    }
                    else
                    {
                        return Result.Cancelled;
                    }
                }
                else
                {
                    // A failed or cancelled body leaves the group unassimilated when it is
                    // disposed.
                    return result;
                }
            }
        }
        else
        {
            return ExecuteInternal(ref message, elements);
        }
    }
    private Result ExecuteInternal(ref string message, ElementSet elements)
    {

        // The prompt comes before the license check, so it can appear even when the command then
        // cancels for licensing.
        InitializeUsageReportingSettings();
        if (RequiresLicense)
        {
            // Verify is tried only when the license is not already active; the second test
            // decides, so a failed verification cancels the command.
            if (!ApplicationData.License.IsActive)
                ApplicationData.License.Verify();
            if (!ApplicationData.License.IsActive)
                return Result.Cancelled;
        }
        return ExecuteAfterLicenseCheck(ref message, elements);
    }
    private Result ExecuteAfterLicenseCheck(ref string message, ElementSet elements)
    {
        // The view check precedes validation, so a missing view cancels without validating the
        // document.
        if(!ValidateActiveGraphicalView())
            return Result.Cancelled;
        else if (RequiresValidatedDocument && !Doc!.IsFamilyDocument)
        {
            // Family documents skip validation entirely; the validator answers Success, LimitedCommandAccess
            // or Failed, and a failure is treated as an error, not a cancel.
            switch (Doc.ElumToolsValidateDocument())
            {
                // Both Validated and Success let the command run.
                case RevitExtensions.ElumToolsDocumentValidation.Validated:
                case RevitExtensions.ElumToolsDocumentValidation.Success:
                    return ExecuteCommand(ref message, elements);
                case RevitExtensions.ElumToolsDocumentValidation.NotValidated:
                case RevitExtensions.ElumToolsDocumentValidation.LimitedCommandAccess:
                    return Result.Cancelled;
                default:
                    // Any other answer throws; the exception leaves through Execute's rethrow
                    // after the cache is cleared and the UI refreshed.
                    throw new Exception($"{ApplicationData.ProductNameId} could not validate document during command.");
            }
        }
        else
        {
            return ExecuteCommand(ref message, elements);
        }
    }
    private Result ExecuteCommand(ref string message, ElementSet elements)
    {
        Result result = Execute();
        // CommandMessage set by the subclass flows back to Revit through the ref parameter.
        message = CommandMessage;
        elements = CommandElements;
        return result;
    }
    private void InitializeCommandData(ExternalCommandData commandData)
    {
        CommandData = commandData;
        // Without an Application nothing else is gathered, so Doc, UIDoc, Links, Phase,
        // ProjectSettings and SelectedElements keep whatever values they had.
        if (commandData?.Application == null)
        {
            return;
        }
        UIApp = commandData.Application;
        App = UIApp?.Application;
        // ActiveUIDocument is null when no document is open; Doc is then left unset.
        UIDoc = UIApp?.ActiveUIDocument;
        if (UIDoc != null)
            Doc = UIDoc.Document;
        // Cleared before gathering as well, so this run starts from an empty cache.
        ElumToolsCommandCache.Clear();

        if (Doc != null)
        {
            try
            {
                // A null result or any exception yields an empty list, so Links is non-null
                // whenever Doc is.
                Links = Doc.GetLoadedLinkedDoumentInfos()?.ToList() ?? new List<LinkedDocumentInfo>();
            }
            catch (Exception )
            {
                Links = new List<LinkedDocumentInfo>();
            }
            var view = ActiveCommandView;
            // Phase is only looked up when a view exists; a lookup failure sets it to null.
            if (view != null)
            {
                try
                {
                    Phase = view.GetPhase();
                }
                catch (Exception )
                {
                    Phase = null;
                }
            }
            try
            {
                // Missing project information, a null settings result or an exception all fall
                // back to default ProjectSettings, so it is non-null once Doc is set.
                var projectInformationElement = Doc.ProjectInformationElumTools();
                ProjectSettings = projectInformationElement != null ? projectInformationElement.ProjectSettings() : null;
                if (ProjectSettings == null) ProjectSettings = new ProjectSettings();
            }
            catch (Exception )
            {
                ProjectSettings = new ProjectSettings();
            }
        }
        if (UIDoc != null)
        {
            try
            {
                var selectedIds = UIDoc.Selection?.GetElementIds();
                if (selectedIds != null && UIDoc.Document != null)
                {
                    // Null elements are dropped before each is wrapped in an ElementInfo; an
                    // exception anywhere yields an empty list.
                    SelectedElements = UIDoc.Document.GetElementsFromIds(selectedIds)
                        .Where(e => e != null)
                        .Select(x => new ElementInfo(x))
                        .Where(ei => ei != null)
                        .ToList();
                }
                else
                {
                    SelectedElements = new List<ElementInfo>();
                }
            }
            catch (Exception )
            {
                SelectedElements = new List<ElementInfo>();
            }
        }
    }
    private bool ValidateActiveGraphicalView()
    {
        // A null Doc counts as having no active graphical view; the user sees a message and the
        // command cancels.
        if (RequiresActiveGraphicalView && Doc?.ActiveGraphicalView() == null)
        {
            RevitMessages.GraphicalViewRequired();
            return false;
        }
        return true;
    }
    private void InitializeUsageReportingSettings()
    {
        // Runs once: the Initialized flag is saved after the user answers, so later commands skip
        // the dialog.
        if (!ApplicationData.ExceptionSettings.AutomaticallyReportExceptionsInitialized)
        {
            using (var dialog = new TaskDialog($"{ApplicationData.ProductNameId} {"Quality Improvement Program".LocalizeOrDefault()}"))
            {
                dialog.MainInstruction = $"{ApplicationData.ProductNameId} {"Quality Improvement Program".LocalizeOrDefault()}";
                dialog.MainContent = $"Would you like to automatically send feedback on how you use {ApplicationData.ProductNameId}?".LocalizeOrDefault();
                dialog.MainContent += Environment.NewLine;
                dialog.MainContent += Environment.NewLine + $"The information you send (error reports, usage statistics, etc) will help us improve the reliability and performance of {ApplicationData.ProductNameId}".LocalizeOrDefault();
                dialog.MainContent += Environment.NewLine;
                dialog.MainContent += Environment.NewLine + $"You may change this option from {ApplicationData.ProductNameId} Settings.".LocalizeOrDefault();
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Enable (Recommended)".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Disable".LocalizeOrDefault());
                // Only Disable turns reporting off; Enable and any other result, such as closing
                // the dialog, turn it on.
                if (dialog.Show() == TaskDialogResult.CommandLink2)
                {
                    ApplicationData.ExceptionSettings.AutomaticallyReportExceptions = false;
                }
                else
                {
                    ApplicationData.ExceptionSettings.AutomaticallyReportExceptions = true;
                }
                ApplicationData.ExceptionSettings.AutomaticallyReportExceptionsInitialized = true;
                ApplicationData.ExceptionSettingsProvider.Save(ApplicationData.ExceptionSettings);
            }
        }
    }
    private bool IsCommandAvailable(UIApplication applicationData, CategorySet selectedCategories)
    {
        // Availability uses the stored license state and does not call Verify; a license needing
        // an update also disables the button.
        if (RequiresLicense)
        {
            if (!ApplicationData.License.IsAssumedActive)
                return false;
            if (ApplicationData.License.UpdateRequired)
                return false;
        }
        // The document kind picks the flag to test; for example ElumToolsProjectCommand allows
        // only ProjectDocument, so in a family document HasFlag(FamilyDocument) is false and the
        // button is disabled.
        if (applicationData.ActiveUIDocument == null)
        {
            if (!CommandAvailablity.HasFlag(ElumToolsCommandAvailability.NoDocument))
                return false;
        }
        else if (applicationData.ActiveUIDocument.Document.IsFamilyDocument)
        {
            if (!CommandAvailablity.HasFlag(ElumToolsCommandAvailability.FamilyDocument))
                return false;
        }
        else
        {
            if (!CommandAvailablity.HasFlag(ElumToolsCommandAvailability.ProjectDocument))
            {
                return false;
            }
            else if (RequiresInitializedDocument == true)
            {
                // While the InitializeProjectButton is visible, commands that require an
                // initialized document are disabled.
                if (ElumToolsApplication.InitializeProjectButton.Visible)
                    return false;
            }
        }
        return true;
    }
    /// <summary>
    /// Revit's availability hook; the category selection is passed through but not consulted.
    /// </summary>
    bool IExternalCommandAvailability.IsCommandAvailable(UIApplication applicationData, CategorySet selectedCategories)
    {
        return IsCommandAvailable(applicationData, selectedCategories);
    }
}
