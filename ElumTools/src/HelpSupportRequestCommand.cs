/*
 * Opens a support request web page in a browser, passing the product name id, the assembly file
 * version and the license installation id as query values, then returns Cancelled.
 */
using System;
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class HelpSupportRequestCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			string productId = Valrefen.Revit.ApplicationData.ProductNameId;
			Version productVersion = AssemblyData.FileVersion;
			string installationId = Valrefen.Revit.ApplicationData.License.InstallationId;

			// The version is formatted with Version.ToString, so a full version gives four parts,
			// such as 1.2.3.4.
			Web.OpenWithBrowser($"https://www.vendor.example/SupportRequest?&Product={productId}&Version={productVersion}&InstallID={installationId}");
			return Result.Cancelled;
		}
	}
}
