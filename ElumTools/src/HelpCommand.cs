/*
 * Looks up the help topic provider for the product info topic, shows that help, and returns
 * Cancelled.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class HelpCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
            var helpLinkProvider = ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.HelpElumToolsProductInfo);
			helpLinkProvider.ShowHelp();
			return Result.Cancelled;
		}
	}
}
