/*
 * Shows a "Hello World." task dialog. Both of its overrides return false, switching off the
 * license and validated-document requirements that other ElumTools commands keep.
 */
using System.Runtime.Versioning;

using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

using Valrefen.Licensing;
using Valrefen.Revit;
using Valrefen.UI;

namespace ElumTools
{
    [Transaction(TransactionMode.Manual)]
    public class HelloWorldCommand : ElumToolsTestCommand
    {
        protected override bool RequiresLicense => false;
        protected override bool RequiresValidatedDocument => false;


        public override Result Execute()
        {
            Autodesk.Revit.UI.TaskDialog.Show(nameof(ElumTools), "Hello World.");
            return Result.Succeeded;
        }

    }
}
