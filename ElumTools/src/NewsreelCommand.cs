/*
 * Launches the newsreel in user-action mode with the license installation id and returns
 * Cancelled.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;
using Valrefen.UI;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class NewsreelCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			Newsreel.Launch(Newsreel.Mode.UserAction, ApplicationData.License.InstallationId);
            return Result.Cancelled;
		}
	}
}
