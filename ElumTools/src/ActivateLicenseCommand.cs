/*
 * Runs license verification and then the update check with version validation, in that order, and
 * returns Cancelled in every case.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class ActivateLicenseCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			ApplicationData.License.Verify();
			ApplicationData.License.CheckForUpdatesAndValidateVersion();
			return Result.Cancelled;
		}
	}
}
