/*
 * Opens the store web page in a browser and returns Cancelled.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    public class HelpStoreLinkCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			Web.OpenWithBrowser("https://www.vendor.example/Store");
			return Result.Cancelled;
		}
	}
}
