/*
 * Shared entry point for the calculation commands. Execute checks the document, the volume
 * computation settings, annual daylighting for daylighting views and the active graphical view. It
 * then applies that view's calculation mode and only afterwards calls the subclass's
 * ExecuteCalculation. After the document check, refusals return Succeeded, so here only a missing
 * document yields Failed.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Helios;
using Valrefen.Licensing;
using Valrefen.Revit;
using System.Collections.Generic;
using System.Runtime.Versioning;

namespace ElumTools;

[SupportedOSPlatform("windows")]
public abstract class CalculateBaseCommand : ElumToolsProjectAnyViewCommand
{
    private CalculationMode _CalculationMode;

    protected CalculationMode CalculationMode
    {
        get
        {
            // The default value doubles as "not read yet", so a view whose mode is the default is
            // queried again on every read. Execute compares the view's mode directly, and
            // ExecuteCalculation reads this property only after ApplyCalculationMode has run.
            if (_CalculationMode == default)
            {
                View? currentView = Doc?.ActiveGraphicalViewDocOrUIDoc(UIDoc!);
                _CalculationMode = currentView?.GetCalculationMode() ?? default;
            }
            return _CalculationMode;
        }
    }

    /// <summary>
    /// Unlike CalculationMode this is not cached. Each read queries the active view and falls back
    /// to default when there is no document or view.
    /// </summary>
    protected HR_DisplayComponent LightComponent => Doc?.ActiveGraphicalViewDocOrUIDoc(UIDoc!)?.GetLightComponent() ?? default;

    public override Result Execute()
    {
        bool isDocValid = AssertDocNotNullOrWarn();
        if(!isDocValid) return Result.Failed;

        bool isValid = RevitMessages.ValidateVolumeComputations(Doc!);
        if(!isValid) return Result.Succeeded;

        View? currentView = Doc!.ActiveGraphicalViewDocOrUIDoc(UIDoc!);
        if (currentView != null && currentView.GetCalculationMode() == CalculationMode.Daylighting)
        {
            // The annual simulation is validated only when both daylighting and annual daylighting
            // are enabled in ProjectSettings.
            if ((ProjectSettings?.Daylighting?.DaylightEnabled ?? false) && ProjectSettings.Daylighting.AnnualDaylightEnabled)
            {
                bool isValidAnnualSimulation = RevitMessages.ValidateAnnualSimulation();
                if (!isValidAnnualSimulation) return Result.Succeeded;                    
            }
        }

        if(currentView is not null)
        {
            // The mode is applied before validation, so the tooltip in ValidateCalculationMode
            // reports the mode the view has just been given.
            currentView.ApplyCalculationMode();
            bool isValidCalculatuinMode = ValidateCalculationMode();
            if (!isValidCalculatuinMode) return Result.Succeeded;
        }
        else
        {
            RevitMessages.GraphicalViewRequired();
            return Result.Succeeded;
        }

        return ExecuteCalculation();
    }

    protected abstract Result ExecuteCalculation();

    protected abstract string GetEnviornmentName(List<ElementInfo?> elements);

    protected virtual bool ValidateCalculationMode()
    {
        View? currentView = Doc?.ActiveGraphicalViewDocOrUIDoc(UIDoc!);
        if (currentView == null)
        {
            RevitMessages.GraphicalViewRequired();
            return false;
        }
        else if(ProjectSettings is null)
        {
            RevitMessages.RequiredDataMissing("Project Settings");
            return false;
        }
        else
        {
            Tooltips.CalculationMode(currentView.GetCalculationMode(), currentView.GetLightComponent(), ProjectSettings);
        }
        return true;
    }

    private bool AssertDocNotNullOrWarn()
    {
        if (Doc is not null) return true;
        RevitMessages.NullReferenceDetected(nameof(Document));
        return false;
    }
}
