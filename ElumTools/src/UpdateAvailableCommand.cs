/*
 * Opens the license's check-for-updates web page and returns Cancelled; the patch-available
 * command makes the identical call.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class UpdateAvailableCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			ApplicationData.License.LaunchCheckForUpdatesWebPage();
			return Result.Cancelled;
		}
	}
}
