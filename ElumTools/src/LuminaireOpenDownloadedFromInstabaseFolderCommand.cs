/*
 * Opens Windows Explorer on the folder of photometric data downloaded from Instabase and returns
 * Cancelled; Process.Start does not wait for Explorer to exit.
 */
using System.Diagnostics;
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class LuminaireOpenDownloadedFromInstabaseFolderCommand : ElumToolsProjectAnyViewCommand
	{
		public override Result Execute()
		{
			Process.Start("Explorer.exe", ApplicationData.FileSystem.PhotometricDataDownloadedFromInstabaseFolder.FullName);
			return Result.Cancelled;
		}
	}
}
