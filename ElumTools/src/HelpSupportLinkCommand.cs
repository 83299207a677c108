/*
 * Opens the support web page in a browser and returns Cancelled.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    public class HelpSupportLinkCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			Web.OpenWithBrowser("https://www.vendor.example/Support");
			return Result.Cancelled;
		}
	}
}
