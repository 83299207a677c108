/*
 * Switches the active graphical view between showing composite and direct-only lighting results.
 * Each concrete command supplies one display component through the abstract LightComponent
 * property. The shared Execute resolves the active view, writes that component to it and refreshes
 * the view's mode or metric display only when the write succeeds. A refused write is taken as a
 * view-template lock, so a tooltip is shown and the command returns Cancelled rather than Failed.
 * The reset command derives its component from the view's stored results-to-use value and falls
 * back to a default based on the calculation mode.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Helios;
using Valrefen.Revit;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;

namespace ElumTools
{
    [Transaction(TransactionMode.Manual), SupportedOSPlatform("windows")]
    public abstract class ChangeLightComponentCommand : ElumToolsProjectCommand
    {
        public override Result Execute()
        {
            // Both are needed because the view is resolved through either the document or the UI
            // document, and a missing one is a hard failure rather than a cancellation.
            if (Doc == null || UIDoc == null)
            {
                RevitMessages.NullReferenceDetected("Document or UIDocument");
                return Result.Failed;
            }
            var view = Doc.ActiveGraphicalViewDocOrUIDoc(UIDoc);
            if (view == null)
                return Result.Cancelled;

            // UpdateModeOrMetric runs only after a true result, so a rejected write leaves the
            // view's display untouched.
            var setResult = view.SetLightComponent(LightComponent);
            if (setResult)
            {
                view.UpdateModeOrMetric();
                return Result.Succeeded;
            }
            Tooltips.LightComponentLockedByViewTemplate();
            return Result.Cancelled;
        }

        /// <summary>
        /// Execute reads this only after the view has been found; subclasses fix it to a constant
        /// or, for the reset command, compute it from that view.
        /// </summary>
        public abstract HR_DisplayComponent LightComponent { get; }
    }
    [Transaction(TransactionMode.Manual)]
    public class GlobalIlluminationCommand : ChangeLightComponentCommand
    {
        public override HR_DisplayComponent LightComponent => HR_DisplayComponent.Composite;
    }
    [Transaction(TransactionMode.Manual)]
    public class DirectOnlyCommand : ChangeLightComponentCommand
    {
        public override HR_DisplayComponent LightComponent => HR_DisplayComponent.Direct;
    }
    [Transaction(TransactionMode.Manual), SupportedOSPlatform("windows")]
    public class ResetLightComponentCommand : ChangeLightComponentCommand
    {
        /// <summary>
        /// Evaluated before SetLightComponent; with no document or view it returns Composite, and
        /// Execute then fails or cancels on its own null checks.
        /// </summary>
        public override HR_DisplayComponent LightComponent
        {
            get
            {
                if (Doc == null || UIDoc == null)
                    return HR_DisplayComponent.Composite;

                var view = Doc.ActiveGraphicalViewDocOrUIDoc(UIDoc);
                if (view == null)
                    return HR_DisplayComponent.Composite;

                var componentParameterValue = view?.SharedParameter(Valrefen.Revit.SharedParameter.ViewResultsToUse)?.AsString();
                // If no results-to-use value is stored, or the stored value names no component
                // (the results mode stores "Points" or "Spatial Maps"), the default follows the
                // calculation mode: Emergency shows direct light only and every other mode shows
                // global illumination.
                if (componentParameterValue.IsNullOrEmpty() || !System.Enum.TryParse(componentParameterValue, true, out HR_DisplayComponent storedComponent))
                {
                    var activeMode = view.GetCalculationMode();
                    return activeMode switch
                    {
                        CalculationMode.Emergency => HR_DisplayComponent.Direct,
                        _ => HR_DisplayComponent.Composite,
                    };
                }
                // A stored value is matched case-insensitively, so "direct" or "Direct" both
                // reapply Direct unchanged.
                return storedComponent;
            }
        }
    }
}
