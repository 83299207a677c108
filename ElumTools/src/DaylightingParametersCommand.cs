/*
 * Edits the project's daylighting parameters in a dialog. On OK it writes them back to the project
 * information element and refreshes the daylighting UI for the active graphical view. Daylighting
 * data that is missing, or has no site, is first seeded from the Revit project. The dialog also
 * gets the site and weather database paths, the project site and compass north.
 */
using System.Runtime.Versioning;
using System.Windows.Forms;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.HeliosViewer;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class DaylightingParametersCommand : ElumToolsProjectCommand
	{
		public override Result Execute()
		{
			if (Doc == null)
			{
				RevitMessages.NullReferenceDetected("Document");
				return Result.Failed;
			}

			if (ProjectSettings.Daylighting == null || ProjectSettings.Daylighting.Site == null)
				ProjectSettings.Daylighting = Doc.RevitProjectInitialDaylightParameters(ProjectSettings);

			// Daylighting is switched on in the in-memory settings before the dialog opens, but
			// only the OK path writes the settings back to the project.
			ProjectSettings.Daylighting.DaylightEnabled = true;
			using (var form = new DaylightParametersForm(ProjectSettings.Daylighting, true, false, true, false, ApplicationData.FileSystem.DaylightingSiteDatabaseFileInfo.FullName, ApplicationData.FileSystem.DaylightingWeatherDatabaseFileInfo.FullName, Doc.RevitProjectSite(), "Revit Project Site", Doc.RevitProjectCompassNorth(), null, ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.Daylighting), ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.FormsCommonDaylighting)))
			{
				form.SiteFormHelpTopicProvider =  ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.FormsCommonDaylightSites);
				form.StationFormHelpTopicProvider = ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.FormsCommonDaylightStations);

				if (form.ShowDialog() == DialogResult.OK)
				{
					Doc.ProjectInformationElumTools().ProjectSettings(ProjectSettings);
					ElumToolsApplication.RefreshDaylightingUI(Doc.ActiveGraphicalView(), ProjectSettings);
					return Result.Succeeded;
				}

				return Result.Cancelled;
			}
		}
	}
}
