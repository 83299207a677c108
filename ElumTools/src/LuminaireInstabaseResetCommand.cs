/*
 * Launches Instabase with the license's Instabase id and true as the second argument, then returns
 * Cancelled; the plain Instabase command passes false instead.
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
    public class LuminaireInstabaseResetCommand : ElumToolsProjectAnyViewCommand
	{
		public override Result Execute()
		{
			Instabase.Launch(ApplicationData.License.InstabaseId, true);
			return Result.Cancelled;
		}
	}
}
