/*
 * Opens the training web page in a browser and returns Cancelled.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    public class TrainingCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			Web.OpenWithBrowser("https://www.maker.example/ElumTools/Training");
			return Result.Cancelled;
		}
	}
}
