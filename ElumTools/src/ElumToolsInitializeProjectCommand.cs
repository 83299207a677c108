/*
 * Turns RequiresInitializedDocument off for whatever the base project command checks under that
 * flag; Execute itself does nothing and returns Succeeded.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    public class ElumToolsInitializeProjectCommand : ElumToolsProjectAnyViewCommand
	{
		protected override bool RequiresInitializedDocument => false;

		public override Result Execute()
		{
			return Result.Succeeded;
		}
	}
}
