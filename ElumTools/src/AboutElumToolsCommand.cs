/*
 * Shows the product's modal About dialog. It is filled with the product name id, full name and
 * version, the company name, the large command image, the license banner, the documentation folder
 * path and a web address built from the product name id. The dialog is disposed when closed, and
 * the command returns Cancelled whatever the user does.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using System.Windows.Forms;
using Valrefen.HeliosViewer;
using Valrefen.Revit;

using ElumTools.Properties;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class AboutElumToolsCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
            using (var form = new AboutForm(ApplicationData.ProductNameId,
                ApplicationData.ProductFullName,
                ApplicationData.ProductNameFullVersion,
                ApplicationData.CompanyName,
                2011,
                Resources.Images.AboutElumToolsCommand_Large,
                Properties.Resources.ElumTools_LicenseBanner,
                ApplicationData.ProductDocumentationFolderPath,
                $"www.{ApplicationData.ProductNameId}.com"))
            {
			    form.ShowDialog();
            }
			return Result.Cancelled;
		}
	}
}
