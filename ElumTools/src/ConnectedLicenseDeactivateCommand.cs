/*
 * Releases the current license through the shared license object and returns Cancelled; this code
 * shows no confirmation first.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class ConnectedLicenseDeactivateCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			ApplicationData.License.Release();
			return Result.Cancelled;
		}
	}
}
