/*
 * Runs license verification only and returns Cancelled; unlike the activate-license command, it
 * does not go on to the update check.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class ConnectedLicenseActivateCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			ApplicationData.License.Verify();
			return Result.Cancelled;
		}
	}
}
