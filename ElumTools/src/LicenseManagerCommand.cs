/*
 * Shows the license window and, once Show returns, runs the update check with version validation;
 * the command returns Cancelled.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class LicenseManagerCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			ApplicationData.License.Show();
			ApplicationData.License.CheckForUpdatesAndValidateVersion();
			return Result.Cancelled;
		}
	}
}
