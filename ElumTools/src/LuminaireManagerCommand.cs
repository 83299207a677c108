/*
 * Opens the luminaire manager dialog for the current document and the selected elements. First it
 * prepares the dialog's photometric data viewer with the project's length units, the minimum
 * toolbox version, the luminaire settings, a help topic and the two color options from the
 * calculation settings. A null document is reported and fails the command; otherwise OK gives
 * Succeeded and any other result gives Cancelled.
 */
using System.Runtime.Versioning;
using System.Windows.Forms;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class LuminaireManagerCommand : ElumToolsProjectAnyViewCommand
    {
        public override Result Execute()
        {
            if (Doc == null)
            {
                RevitMessages.NullReferenceDetected("Document");
                return Result.Failed;
            }

            using (var luminaireManagerForm = new LuminaireManagerForm(Doc, SelectedElements, ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.LuminaireManagerForm)))
            {
                // The viewer shows lengths in the same unit the project uses.
                luminaireManagerForm.PhotometricDataViewer1.DisplayUnits = ProjectUnits.Length(Doc);
                luminaireManagerForm.PhotometricDataViewer1.Initialize(
                    ApplicationData.MinimumPhotometricToolboxVersion,
                    ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.Luminaires),
                    ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.SpecPanelComponentLuminaires),
                    ApplicationData.Settings.Calculation.Luminaires.EnableColorFilters,
                    ApplicationData.Settings.Calculation.Luminaires.EnableColorTemperature);

                if (luminaireManagerForm.ShowDialog() == DialogResult.OK)
                {
                    return Result.Succeeded;
                }

                return Result.Cancelled;
            }
        }
    }
}
