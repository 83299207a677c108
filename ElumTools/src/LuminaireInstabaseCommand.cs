/*
 * Launches Instabase with the license's Instabase id and false as the second argument, then
 * returns Cancelled; the reset command makes the same call with true.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Licensing;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class LuminaireInstabaseCommand : ElumToolsProjectAnyViewCommand
	{
		public override Result Execute()
		{
			Instabase.Launch(ApplicationData.License.InstabaseId, false);
			return Result.Cancelled;
		}
	}
}
