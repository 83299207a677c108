/*
 * Opens the application settings dialog on the shared settings, exception settings and settings
 * provider. Confirming replaces and saves both settings objects and pushes two of the new values
 * into static switches. Cancelling reloads both settings objects from their providers.
 */
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using System.Windows.Forms;
using Valrefen.Revit;
using Valrefen.Core;
using Valrefen.Graphics.OpenGL;

namespace ElumTools
{
	[TransactionAttribute(TransactionMode.Manual)]
    [SupportedOSPlatform("windows")]
    public class ApplicationSettingsCommand : ElumToolsGeneralCommand
	{
		public override Result Execute()
		{
			using (var form = new ApplicationSettingsForm(Doc, ApplicationData.Settings, ApplicationData.ExceptionSettings, ApplicationData.SettingsProvider))
			{
				if (form.ShowDialog() == DialogResult.OK)
				{
					ApplicationData.Settings = form.Settings;
					ApplicationData.ExceptionSettings = form.ExceptionSettings;
					// Saving reads ApplicationData.Settings after the assignment above, so the
					// dialog's values are what gets stored.
					ApplicationData.SettingsProvider.Save(ApplicationData.Settings);
					ApplicationData.ExceptionSettingsProvider.Save(ApplicationData.ExceptionSettings);
					// These two are set through their types, so the new polygon merging mode and
					// OpenGL flag apply process-wide from here on.
					RegionBoolean.Mode = ApplicationData.Settings.Calculation.AdvancedGeometry.PolygonMergingMode;
					CanvasOpenGL.LegacyOpenGL = ApplicationData.Settings.LegacyOpenGL;
				}
				else
				{
					// Reloading restores the stored values in case the dialog changed the objects
					// it was handed.
					ApplicationData.Settings = ApplicationData.SettingsProvider.Load();
					ApplicationData.ExceptionSettings = ApplicationData.ExceptionSettingsProvider.Load();
				}
			}

			return Result.Succeeded;
		}
	}
}
