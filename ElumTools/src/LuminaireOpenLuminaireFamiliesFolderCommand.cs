/*
 * Opens Windows Explorer on the luminaire families folder path and returns Cancelled;
 * Process.Start does not wait for Explorer to exit.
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
    public class LuminaireOpenLuminaireFamiliesFolderCommand : ElumToolsProjectAnyViewCommand
	{
		public override Result Execute()
		{
            Process.Start("Explorer.exe", ApplicationData.LuminaireFamiliesFolderPath);
			return Result.Cancelled;
		}
	}
}
