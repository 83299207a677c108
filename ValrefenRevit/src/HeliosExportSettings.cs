/*
 * Holds the inputs for a Helios export: host document, linked documents, phase, calculation
 * settings, environment name and description, calculation mode and light component. The
 * constructor resolves the working 3D view and project information view from the document once;
 * the With methods then return altered copies made through MemberwiseClone without touching the
 * original, so copies share every referenced object such as the document and settings. Because
 * MemberwiseClone keeps the runtime type, With copies of HeliosGroupExportSettings stay group
 * settings and keep GroupName.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Helios;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class HeliosExportSettings
{
    public HeliosExportSettings(Document doc, IEnumerable<LinkedDocumentInfo> links, Phase phase, CalculationSettings settings, string enviornmentName, string enviornmentDescription, CalculationMode mode, HR_DisplayComponent lightComponent)
    {
        HostDocument = doc;
        LinkedDocumentInfo = links;
        _CalculationPhase = phase;
        _CalcModeOrDefault = mode;
        _ElumToolsCalculationSettings = settings;
        // The view is looked up for the constructor's phase; WithCalculationPhase later changes
        // only the phase field, and the copy keeps this view.
        WorkingView3D = doc.FindOrCreateWorkingView3d(ElumToolsWorkingView.WorkingView, phase);
        ProjectInfoView = doc.ProjectInformationElumTools();
        _EnvironmentName = enviornmentName;
        _EnvironmentDescription = enviornmentDescription;
        _LightComponent = lightComponent;
    }

    private HeliosExportSettings ShallowCopy()
    {
        return (HeliosExportSettings)MemberwiseClone();
    }

    /// <summary>
    /// The action runs on the copy before it is returned, so the receiver's fields stay as they
    /// were.
    /// </summary>
    private HeliosExportSettings ShallowCopyWith(Action<HeliosExportSettings> action)
    {
        var copy = (HeliosExportSettings)MemberwiseClone();
        action(copy);
        return copy;
    }

    public Document HostDocument { get; private set; }
    string _EnvironmentName;
    public string EnvironmentName
    {
        get { return _EnvironmentName.EmptyIfNull(); }
    }

    public HeliosExportSettings WithEnviornmentName(string value)
    {
        return ShallowCopyWith(copy => copy._EnvironmentName = value);
    }

    string _EnvironmentDescription;
    public string EnvironmentDescription
    {
        get { return _EnvironmentDescription.EmptyIfNull(); }
    }

    public HeliosExportSettings WithEnvironmentDescription(string value)
    {
        return ShallowCopyWith(copy => copy._EnvironmentDescription = value);
    }

    public IEnumerable<LinkedDocumentInfo> LinkedDocumentInfo { get; private set; }
    Phase _CalculationPhase;
    public Phase CalculationPhase
    {
        get { return _CalculationPhase; }
    }

    public HeliosExportSettings WithCalculationPhase(Phase value)
    {
        return ShallowCopyWith(copy => copy._CalculationPhase = value);
    }

    CalculationSettings _ElumToolsCalculationSettings;
    public CalculationSettings ElumToolsCalculationSettings
    {
        get { return _ElumToolsCalculationSettings; }
    }

    public HeliosExportSettings WithElumToolsCalculationSettings(CalculationSettings value)
    {
        return ShallowCopyWith(copy => copy._ElumToolsCalculationSettings = value);
    }

    HR_DisplayComponent _LightComponent;
    public HR_DisplayComponent LightComponent
    {
        get { return _LightComponent; }
    }

    public HeliosExportSettings WithLightComponent(HR_DisplayComponent value)
    {
        return ShallowCopyWith(copy => copy._LightComponent = value);

    }

    public RadiosityParameters GetRadiosityParameters()
    {
        // For interreflected light, both stopping criteria of a new LightAbsorbed are set to zero
        // and applied through WithLightAbsorbed; any other component returns the stored radiosity
        // parameters as they are.
        if (LightComponent == HR_DisplayComponent.Interreflected)
        {
            var la = new LightAbsorbed();
            la.InteriorStoppingCriterion = la.ExteriorStoppingCriterion = 0;
            return ElumToolsCalculationSettings.Radiosity.WithLightAbsorbed(la);
        }
        else
        {
            return ElumToolsCalculationSettings.Radiosity;
        }
    }
    public ViewDrafting? ProjectInfoView { get; private set; }

    public View? WorkingView3D { get; private set; }

    public string HeliosSafeEnviornmentName()
    {
        // Converts to ASCII first, then replaces characters not allowed in file names with an
        // underscore.
        return EnvironmentName.ToAscii().ReplaceInvalidFileNameCharacters("_");
    }

    CalculationMode _CalcModeOrDefault;
    public CalculationMode CalcModeOrDefault
    {
        get 
        {
            // None is reported as Default, so readers never see None through this property.
            if (_CalcModeOrDefault == CalculationMode.None)
            {
                return CalculationMode.Default;
            }
            return _CalcModeOrDefault;
        }
    }

    /// <summary>
    /// Unlike the With methods, this setter changes the instance in place, and copies made earlier
    /// keep their own value.
    /// </summary>
    public string? FolderName { get; set; }
}

[SupportedOSPlatform("windows")]
public class HeliosGroupExportSettings : HeliosExportSettings
{
    public HeliosGroupExportSettings(Document doc, IEnumerable<LinkedDocumentInfo> links, Phase phase, CalculationSettings settings, string enviornmentName, string enviornmentDescription, CalculationMode mode, HR_DisplayComponent lightComponent, string groupName) 
        : base(doc, links, phase, settings, enviornmentName, enviornmentDescription, mode, lightComponent)
    {
        GroupName = groupName;
    }
    public string GroupName { get; set; }
}
