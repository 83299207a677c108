/*
 * Handles the viewer's toolbar menus, dialogs and keyboard shortcuts. Each handler writes the
 * user's choice into the shared Display parameters or the Helios engine, then redraws where
 * needed. The contour styles dialog is tracked in IsolinesDialog, and related controls stay
 * disabled from just before it opens until its FormClosing handler re-enables them. The resize
 * handler strips text from toolbar buttons one at a time until nothing overflows. Display
 * parameters can be saved to and loaded from XML files.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Graphics;
using Valrefen.Helios;
using Valrefen.UI;
using Valrefen.UI.OpenGL;
namespace Valrefen.HeliosViewer
{
	public partial class HeliosViewer : UserControl
	{
		private void mnuCalcPointsFont_Click(object sender, System.EventArgs e)
		{
			// The drop-down is closed explicitly because DropDown_Closing cancels closes caused by
			// clicking an item.
			btnCalculationPoints.DropDown.Close();
			using (FontDialog dlg = new FontDialog())
			{
				// The font built from the current style lives only for this block, which covers
				// the whole dialog session.
				using (Font orig = Display.CalcPointsTextStyle.CreateDrawingFont())
				{
					dlg.ShowEffects = false;
					dlg.AllowScriptChange = false;
					dlg.ShowApply = true;
					dlg.Font = orig;
					// With MinSize and MaxSize both 10, the dialog offers a single point size.
					dlg.MinSize = 10;
					dlg.MaxSize = 10;

					// The Apply button updates the view live through the same handler OK uses, and
					// the handler is detached once the dialog returns.
					dlg.Apply += ApplyFont;
					if (dlg.ShowDialog(this) == DialogResult.OK)
					{
						// The dialog itself is passed as sender because ApplyFont casts sender to
						// FontDialog.
						ApplyFont(dlg, null);
					}
					dlg.Apply -= ApplyFont;
				}
			}
		}
		private void ApplyFont(object sender, System.EventArgs e)
		{
			Display.CalcPointsTextStyle = ((FontDialog)sender).Font.FontSettings();
			UpdateDisplay(false);
		}
		private void mnuCalcPointsColor_Click(object sender, System.EventArgs e)
		{
			btnCalculationPoints.DropDown.Close();
			using (var dlg = new ColorSelectorForm(ColorSelectorMode.FullRGBColors, Display.CalcPointsColor, "Calc Points Color"))
			{
				if (dlg.ShowDialog() == DialogResult.OK)
				{
					// WithA(1) sets the alpha component to 1 before the colour is stored.
					Display.CalcPointsColor = dlg.Color.WithA(1);
				}
			}
		}

		private void mnuContourStyles_Click(object sender, System.EventArgs e)
		{
			btnContours.DropDown.Close();
			// A non-null IsolinesDialog means a contour dialog is already open, so the else branch
			// only brings it forward.
			if (IsolinesDialog == null)
			{
				// With no contour styles there is nothing to edit, so the command does nothing.
				if (Display.ContourStyles.Styles.IsNullOrEmptyValrefen())
				{
					return;
				}
				var layout = new ValrefenSettingsProviderInfo(Globals.CompanyNameId, Globals.ProductNameId, Globals.ProductVersion, "Settings", "ContourSettingsForm.settings", true);
				using (var dialog = new ContourStylesForm(Display.ContourStyles, Display.CalcPointsMetric, Display.IlluminanceUnits, true, true, true,  layout, HeliosViewerSettings.ContourSettingsHelpTopicProvider))
				{
					dialog.ContourStylesChanged += OnContourStylesChanged;
					dialog.MetricChanged += OnContourMetricChanged;
					dialog.FormClosing += OnContourStylesormClosing;
					// The position aligns the dialog's right edge with the viewer's right edge
					// plus 7 pixels, at the viewer's top. For example, a viewer 800 wide and a
					// dialog 300 wide give an x offset of 507.
					dialog.Location = Viewer.PointToScreen(Viewer.Location + new Size(Viewer.Width - dialog.Width+7, 0));
					// This is set before ShowDialog, which blocks until the dialog closes.
					// OnContourStylesormClosing clears it again.
					IsolinesDialog = dialog;
					mnuShowIsolines.Enabled=false;
					mnuShowSpatialMaps.Enabled=false;
					IlluminanceUnitsControl.Enabled=false;
					dialog.ShowDialog(this);
				}
			}
			else
			{
				IsolinesDialog.BringToFront();
			}
		}
		private void OnContourStylesChanged(ContourStyles settings)
		{
			Display.ContourStyles = settings;
		}
		private void OnContourMetricChanged(Metric metric)
		{
			Display.CalcPointsMetric = metric;
		}
		/// <summary>
		/// This runs for every close reason and undoes the disabling done before ShowDialog.
		/// </summary>
		private void OnContourStylesormClosing(object sender, FormClosingEventArgs e)
		{
			IsolinesDialog = null;
			mnuShowIsolines.Enabled=true;
			mnuShowSpatialMaps.Enabled=true;
			IlluminanceUnitsControl.Enabled=true;
		}
		private void btnContours_CheckedChanged(object sender, System.EventArgs e)
		{
			// Checking the contours button while both isolines and spatial maps are off turns
			// isolines on, so checking it always shows something.
			if (btnContours.Checked && !Display.ShowIsolines && !Display.ShowSpatialMaps)
			{
				Display.ShowIsolines = true;
			}
		}
		private void mnuShowIsolines_CheckedChanged(object sender, System.EventArgs e)
		{
			// Check changes raised before Initialize finishes are ignored.
			if (Initialized && mnuShowIsolines.Checked)
			{
				Display.ShowContours = true;
			}
		}

		private void mnuShowSpatialMaps_CheckedChanged(object sender, System.EventArgs e)
		{
			if (Initialized && mnuShowSpatialMaps.Checked)
			{
				Display.ShowContours = true;
			}
		}

		/// <summary>
		/// The drop-down stays open after an item click, so several options can be changed in one
		/// visit. Other close reasons proceed normally.
		/// </summary>
		private void DropDown_Closing(System.Object sender, ToolStripDropDownClosingEventArgs e)
		{
			if (e.CloseReason == ToolStripDropDownCloseReason.ItemClicked)
			{
				e.Cancel = true;
			}
		}

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			HeliosViewerSettings.CalculationViewerHelpTopicProvider.ShowHelp();
		}


		private void mnuLightComponent_Click(object sender, System.EventArgs e)
		{
			UpdateDisplay(false);
		}

		private void mnuEnvironment_Click(object sender, System.EventArgs e)
		{
			UpdateDisplay(false);
		}



		/// <summary>
		/// A key marked handled by ProcessKey returns true and stops further dialog-key processing.
		/// Any other key falls through to the base class.
		/// </summary>
		protected override bool ProcessDialogKey(Keys keyData)
		{
			KeyEventArgs e = new KeyEventArgs(keyData);
			ProcessKey(e);
			if (e.Handled)
			{
				return true;
			}
			return base.ProcessDialogKey(keyData);
		}

		private void ProcessKey(KeyEventArgs e)
		{
			// Only exact modifier combinations match. F12 with no modifiers starts a calculation
			// without setting Handled, so the base class still sees F12. Ctrl+O opens a file.
			// Ctrl+Shift+Alt+H shows engine info, and Ctrl+Shift+Alt+B toggles the advanced
			// commands.
			switch (e.Modifiers)
			{
				case Keys.None:
					{
						if (e.KeyCode == Keys.F12)
						{
							Helios.Calculate();
						}
						break;
					}

				default:
					{
						switch (e.Modifiers)
						{
							case Keys.Control:
								{
									if (e.KeyCode == Keys.O)
									{
										OpenFile();
										e.Handled = true;
									}
									break;
								}

							default:
								{
									switch (e.Modifiers)
									{
										case Keys.Control | Keys.Shift | Keys.Alt:
											{
												switch (e.KeyCode)
												{
													case Keys.H:
														{
															ShowHeliosInfo();
															e.Handled = true;
															break;
														}

													case Keys.B:
														{
															ExtraneousCommandsVisible = !ExtraneousCommandsVisible;
															e.Handled = true;
															break;
														}
												}

												break;
											}
									}

									break;
								}
						}

						break;
					}
			}
		}


		private bool ExtraneousCommandsVisible
		{
			get { return _ExtraneousCommandsVisible; }
			set
			{
				_ExtraneousCommandsVisible = value;
				mnuFile.Visible = value;
				mnuDisplayMode.Visible = value;
				mnuGamma.Visible = value;
				// The daylighting button stays visible whenever daylighting is enabled, whatever
				// the value is.
				btnDaylighting.Visible = Helios.Daylighting.DaylightEnabled | value;

				Viewer.set_CommandVisible(ViewerCommand.ToggleHelp, value);
				Viewer.set_CommandVisible(ViewerCommand.SelectFont, value);
				Viewer.set_CommandVisible(ViewerCommand.DefaultProjection, value);
				Viewer.set_CommandVisible(ViewerCommand.DefaultCamera, value);
				Viewer.set_CommandVisible(ViewerCommand.NorthArrowSettings, value);
				Viewer.set_CommandVisible(ViewerCommand.LastAnnotationSettings, value);
				// The gamma entry is looked up by name on the viewer's menu, where
				// InitializeViewer inserted the rebuilt item.
				Viewer.mnuDisplayOptions.DropDownItems[mnuGamma.Name].Visible = value;
				SetModeSpecificControlVisibility(Viewer, value);
				// These entries are hidden only when the value is false and the horticulture
				// environment is active.
				mnuRaytrace.Visible = value || !Helios.HorticultureEnviornment;
				mnuIlluminance.Visible = value || !Helios.HorticultureEnviornment;
				mnuLuminance.Visible = value || !Helios.HorticultureEnviornment;
				Viewer.mnuDisplayOptions.DropDownItems[mnuColorTemperature.Name].Visible = value || !Helios.HorticultureEnviornment;
				Viewer.mnuDisplayOptions.DropDownItems[mnuColorTemperatureMode.Name].Visible = value || !Helios.HorticultureEnviornment;
				Viewer.mnuDisplayOptions.DropDownItems[mnuIlluminanceUnits.Name].Visible = value || !Helios.HorticultureEnviornment;

			}
		}
		/// <summary>
		/// Only AnnualDaylight mode changes anything here. In other modes the controls keep their
		/// current visibility.
		/// </summary>
		private void SetModeSpecificControlVisibility(Viewer viewer, bool visible)
		{
			var mode = ViewerMode;
			switch (mode)
			{
				case Globals.Mode.AnnualDaylight:
				{
					mnuLuminousBox.Visible = visible;
					viewer.mnuDisplayOptions.DropDownItems[mnuLuminousBox.Name].Visible = visible;
					mnuLightComponent.Visible = visible;
					viewer.mnuDisplayOptions.DropDownItems[mnuLightComponent.Name].Visible = visible;
					break;
				}
			}
		}
		private void ShowHeliosInfo()
		{
			new Valrefen.UI.TaskDialog(AssemblyData.NameAndFileVersion + " -- Helios Information", new Valrefen.UI.TaskDialogItemBase[] { new Valrefen.UI.TaskDialogLabel("Helios Version:", Helios.HeliosVersion), new Valrefen.UI.TaskDialogLabel("Helios FilePath:", Helios.HeliosFilePath) }).Show();
		}
		private void HeliosViewer_Resize(System.Object sender, System.EventArgs e)
		{
			if (Initialized)
			{
				// Every button first gets its text back. The loop then removes text in a fixed
				// order (raytrace, calc points, calculate, mesh overlay, colour mode, contours,
				// display options) until no item overflows or all seven show only images.
				mnuCalculate.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
				mnuRaytrace.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
				mnuDisplayOptions.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
				btnCalculationPoints.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
				btnContours.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
				btnColorMode.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
				btnMeshOverlay.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
				do
				{
					// Layout is recomputed on each pass so that IsOnOverflow reflects the styles
					// just changed.
					tlbHeliosViewer.ResumeLayout();
					tlbHeliosViewer.PerformLayout();
					var count = 0;
					foreach (var item in tlbHeliosViewer.Items)
					{
						if (((ToolStripItem)item).IsOnOverflow)
							count += 1;
					}
					if (count <= 0)
					{
						break;
					}
					//we can assume that at least one must have an overflow
					if (mnuRaytrace.DisplayStyle == ToolStripItemDisplayStyle.ImageAndText)
					{
						mnuRaytrace.DisplayStyle = ToolStripItemDisplayStyle.Image;
					}
					else if (btnCalculationPoints.DisplayStyle == ToolStripItemDisplayStyle.ImageAndText)
					{
						btnCalculationPoints.DisplayStyle = ToolStripItemDisplayStyle.Image;
					}
					else if (mnuCalculate.DisplayStyle == ToolStripItemDisplayStyle.ImageAndText)
					{
						mnuCalculate.DisplayStyle = ToolStripItemDisplayStyle.Image;
					}
					else if (btnMeshOverlay.DisplayStyle == ToolStripItemDisplayStyle.ImageAndText)
					{
						btnMeshOverlay.DisplayStyle = ToolStripItemDisplayStyle.Image;
					}
					else if (btnColorMode.DisplayStyle == ToolStripItemDisplayStyle.ImageAndText)
					{
						btnColorMode.DisplayStyle = ToolStripItemDisplayStyle.Image;
					}
					else if (btnContours.DisplayStyle == ToolStripItemDisplayStyle.ImageAndText)
					{
						btnContours.DisplayStyle = ToolStripItemDisplayStyle.Image;
					}
					else if (mnuDisplayOptions.DisplayStyle == ToolStripItemDisplayStyle.ImageAndText)
					{
						mnuDisplayOptions.DisplayStyle = ToolStripItemDisplayStyle.Image;
					}
					else
					{
						break;
					}
				} while (true);
			}
		}

		private void btnSingleThreadCalcPoints_Click(object sender, System.EventArgs e)
		{
			if (this.Helios != null)
			{
				if (btnSingleThreadCalcPoints.Checked)
				{
					this.Helios.CalculateCalcPointsMultiThreaded = false;
				}
				else
				{
					// Multithreading is used only with more than two logical processors. For
					// example, ProcessorCount 2 gives false and 4 gives true.
					this.Helios.CalculateCalcPointsMultiThreaded = Environment.ProcessorCount > 2;
				}
			}
		}

		private void mnuLuminance_Click(object sender, System.EventArgs e)
		{
			UpdateDataBindings();
		}

		private void mnuIlluminance_Click(object sender, System.EventArgs e)
		{
			UpdateDataBindings();
		}


		private void btnHideSkyDome_Click(object sender, System.EventArgs e)
		{
			// A checked button hides the sky dome, and an unchecked one shows it.
			if (btnHideSkyDome.Checked == false)
			{
				Display.SkyDome = true;
			}
			else
			{
				Display.SkyDome = false;
			}
		}

		private void mnuCalcPointsMetric_SelectionChanged(object sender, EventArgs e)
		{
		}

		private void SaveDisplayToolStripMenuItem_Click(System.Object sender, System.EventArgs e)
		{
			// The path comes from a save dialog rooted at the environment folder. The Display is
			// written as DataContract XML, tagged with the assembly version.
			var filepath = Helios.EnvironmentFolderPath.GetSaveFileName(null);
			var tempVar = Display;
			var serializer = new ValrefenDataContractSerializer<DisplayParameters>();
			serializer.SerializationMode = Mode.DataContractSerializerXml;
			serializer.SaveFile(AssemblyData.AssemblyVersion, tempVar, filepath);
		}

		private void LoadDisplayToolStripMenuItem_Click(System.Object sender, System.EventArgs e)
		{
			var filepath = GetOpenFileName(Helios.EnvironmentFolderPath, null);
			var serializer = new ValrefenDataContractSerializer<DisplayParameters>();
			var temp_Display = serializer.LoadFile(filepath).DataObject;
			// Assigning through _Display moves the PropertyChanged subscription to the loaded
			// parameters. InitializeDisplay then overrides their illuminance units and registers
			// them with the engine.
			_Display = temp_Display;
			InitializeDisplay();
		}

		private void btnStatisticalSummary_Click(System.Object sender, EventArgs e)
		{
			// Without calculation settings the summary dialog is not shown.
			if (Helios.CalculationSettings is null)
			{
				return;
			}
			var layout = new ValrefenSettingsProviderInfo(Globals.CompanyNameId, Globals.ProductNameId, Globals.ProductVersion, "Settings", "CalculationSettingsForm.settings", true);
			// Only metrics that Display shows are kept, each converted to the current illuminance
			// units. When there are no results, the chain yields null and the form receives null
			// stats.
			var results = Helios?.CalcPointsResults?.Results.Where(r => HeliosStandalone.DisplayMetric(Display, r.Metric)).Select(r => r.ConvertToDisplayUnits(this.Display.IlluminanceUnits));
			var resultsWithNames = results == null ? null : AddDefinitionNameToResults(results, Helios.CalcPointsDefinitions);
			// Each series gets its own Statistics, so the form lists one row per series.
			var statistics = resultsWithNames?.Select(x => new Statistics(new[] { x })).ToList();
			var stats = statistics?.Select(x => new StatisticsWrapper(x)).ToList();
			using (var dialog = new StatisticsForm<StatisticsWrapper>("Statistical Summary", stats, new CalcPointsStatisticsSettings(), true, layout, HeliosViewerSettings.CalculationSettingsHelpTopicProvider))
			{
				dialog.ExpandAllRows();
				dialog.ShowDialog();
			}

		}

		/// <summary>
		/// The results are copied into a list, each stamped with the name of the definition its
		/// DefinitionId finds in the group.
		/// </summary>
		private static IEnumerable<SeriesResult> AddDefinitionNameToResults(IEnumerable<SeriesResult> results, DefinitionGroup definitionGroup)
		{
			var newResults = new List<SeriesResult>();
			foreach (var result in results)
			{
				var definition = definitionGroup.FindDefinition(result.DefinitionId);
				newResults.Add(result.WithDefinitionName(definition.Name));
			}
			return newResults;
		}

		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			// base.Dispose sits in finally so it runs even if disposing the designer components
			// throws.
			try
			{
				if (disposing && components is object)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
	}
}
