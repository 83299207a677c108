/*
 * Checks an ElumTools Revit project against the installed add-in version, migrates its stored data
 * when needed and then registers the document's updaters. Validate asks ConfirmUpgradeDocument for
 * a mode, and for an upgrade or a downgrade it runs UpgradeDocument. That method wraps
 * UpgradeDocumentInternal in one transaction group; the internal method prepares shared
 * parameters, views and settings, then runs the version-gated migrations and the version-agnostic
 * refreshes, and finally records the new version. The starting and target versions are captured
 * once at construction. The progress form and the ErrorMessageShown flag are shared by every step
 * and decide the final ElumToolsDocumentValidation result.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Licensing;
using Valrefen.Revit;
using Valrefen.UI;
using static Valrefen.Revit.RevitExtensions;
using TaskDialog = Valrefen.UI.TaskDialog;
using TaskDialogIcon = Valrefen.UI.TaskDialogIcon;

namespace ElumTools
{
	[SupportedOSPlatform("windows")]
	internal class ElumToolsDocumentValidator
	{
		/// <summary>
		/// Document being validated; every step reads and writes through it.
		/// </summary>
		private Document Doc;
		/// <summary>
		/// Calculation store for this document, used to find, save and re-point calculations during
		/// migration.
		/// </summary>
		private CalculationManager Manager;
		/// <summary>
		/// Version stored in the document when the validator was built; every version-specific
		/// migration gate compares against it.
		/// </summary>
		private Version _StartingVersion;
		/// <summary>
		/// Installed add-in file version; an upgrade ends by writing this value into the document.
		/// </summary>
		private Version _TargetVersion;
		/// <summary>
		/// Created eagerly and shared by all steps; Validate closes it on every exit path through
		/// its finally block.
		/// </summary>
		private ElumToolsProgressForm ProgressForm = new ElumToolsProgressForm(false);
		/// <summary>
		/// Set only when the luminaire parameter step fails after showing its own message, so that
		/// Validate returns LimitedCommandAccess instead of Failed.
		/// </summary>
		private bool ErrorMessageShown;

		public ElumToolsDocumentValidator(Document doc)
		{
			this.Doc = doc;
			this._StartingVersion = doc.ElumToolsVersion();
			this._TargetVersion = AssemblyData.FileVersion;
			this.Manager = new Valrefen.Revit.CalculationManager(doc);
		}

		public Version StartingVersion
		{
			get
			{
				return _StartingVersion;
			}
		}

		/// <summary>
		/// False for a missing version and for 0.0 (the default Version), which marks a document
		/// never stamped by ElumTools; such documents get a full setup but skip the
		/// version-specific migrations.
		/// </summary>
		public bool StartingVersionInitialized
		{
			get
			{
				if (this.StartingVersion == null)
				{
					return false;
				}
				return this.StartingVersion > new Version();
			}
		}

		public Version TargetVersion
		{
			get
			{
				return _TargetVersion;
			}
		}

		/// <summary>
		/// Family documents always get LimitedCommandAccess. None only re-initializes document
		/// info. Upgrade and Downgrade run the same migration path, because the target version is
		/// written either way. Cancel gives LimitedCommandAccess, and any exception gives Failed.
		/// </summary>
		public ElumToolsDocumentValidation Validate(bool forceUpgrade)
		{
			try
			{
				// Do not do a full upgrade on family documents
				if (Doc.IsFamilyDocument)
					return ElumToolsDocumentValidation.LimitedCommandAccess;

				switch (this.ConfirmUpgradeDocument(forceUpgrade))
				{
					case UpgradeMode.None:
						{
							if (!ElumToolsInitializeDocumentInfo())
								return ElumToolsDocumentValidation.Failed;

							return ElumToolsDocumentValidation.Success;
						}
					case UpgradeMode.Upgrade:
					case UpgradeMode.Downgrade:
						{
							// The form is shown only on the upgrade path; the other paths only
							// close it.
							this.InitializeAndShowProgressForm();
							if (!this.UpgradeDocument())
							{
								// A failure that already showed the user a message still leaves
								// limited command access; a silent failure returns Failed.
								if (!this.ErrorMessageShown)
								{
									return ElumToolsDocumentValidation.Failed;
								}
								else
								{
									// If the user has been presented with an error message, we should stop processing.
									// However, they still have the rights accessed from a Revit warning dialog, so return LimitedCommandAccess
									return ElumToolsDocumentValidation.LimitedCommandAccess;
								}
							}
							else
							{
								// This succeeds only if the upgrade left the document reporting
								// the installed file version, so it depends on
								// UpgradeElumToolsVersion having run.
								if (!ElumToolsInitializeDocumentInfo())
									return ElumToolsDocumentValidation.Failed;

								ProgressForm.SetProgress(100, "Complete.".LocalizeOrDefault().LocalizeOrDefault());
								return ElumToolsDocumentValidation.Success;
							}
						}
					case UpgradeMode.Cancel:
						{
							return ElumToolsDocumentValidation.LimitedCommandAccess;
						}
					default:
						{
							return ElumToolsDocumentValidation.Failed;
						}
				}
			}
			catch (Exception e)
			{
				ProgressForm.Close();
				e.Log($"{ApplicationData.ProductNameId} failed to validate document.".LocalizeOrDefault());
				return ElumToolsDocumentValidation.Failed;
			}
			finally
			{
				ProgressForm.Close();
			}
		}


		#region Upgrade Methods

		/// <summary>
		/// Sets the form's icon, caption and from/to text, shows it over the main Revit window,
		/// then lifts it by its own height plus 50 pixels from where it first appears.
		/// </summary>
		private void InitializeAndShowProgressForm()
		{
			ProgressForm.Icon = Icon.FromHandle(Resources.Images.AboutElumToolsCommand_Large.GetHicon());
			ProgressForm.Text = ApplicationData.ProductNameFullVersion;
			ProgressForm.SetProgress(0, "Initializing initialization...".LocalizeOrDefault());
			ProgressForm.SetMainMessage($"{ApplicationData.ProductNameId} is upgrading the project.".LocalizeOrDefault(),
				String.Format($"{"From version".LocalizeOrDefault()}  {StartingVersion}  {"to".LocalizeOrDefault()}  {TargetVersion}"), Resources.Images.AboutElumToolsCommand_Large);
			ProgressForm.Show(Win32WindowWrapper.GetCurrentProcessMainWindow());
			ProgressForm.Location = new System.Drawing.Point(ProgressForm.Location.X, ProgressForm.Location.Y - ProgressForm.Size.Height - 50);
			ProgressForm.Refresh();
		}

		/// <summary>
		/// Chooses the mode. A forced upgrade or an unstamped document gives Upgrade, an older
		/// version gives Upgrade and an equal version gives None. A newer project version asks the
		/// user what to do. For example, project 2021.3 with 2021.2 installed reaches the dialog
		/// branch.
		/// </summary>
		private UpgradeMode ConfirmUpgradeDocument(bool forceUpgrade)
		{
			if (forceUpgrade)
			{
				return UpgradeMode.Upgrade;
			}
			else
			{
				if (!StartingVersionInitialized)
				{
					return UpgradeMode.Upgrade;
				}
				else
				{
					if (this.StartingVersion < this.TargetVersion)
					{
						return UpgradeMode.Upgrade;
					}
					else if (this.StartingVersion == this.TargetVersion)
					{
						return UpgradeMode.None;
					}
					else if (this.StartingVersion > this.TargetVersion)
					{
						var item1 = new TaskDialogLabel($"{ApplicationData.ProductNameId} Upgrade Required.".LocalizeOrDefault(),
							$"The {ApplicationData.ProductNameId} version of the project is newer than the installed version.".LocalizeOrDefault() +
							$"{Environment.NewLine}{ApplicationData.ProductNameId} {"Project Version:".LocalizeOrDefault()}  {StartingVersion}" +
							$"{Environment.NewLine}{ApplicationData.ProductNameId} {"Installed Version:".LocalizeOrDefault()}  {TargetVersion}");
						var item2 = new TaskDialogLabel(String.Format($"{"Perform the following steps to upgrade".LocalizeOrDefault()} {ApplicationData.ProductNameId}."),
							"(1)  Close Revit.".LocalizeOrDefault() + Environment.NewLine +
							$"(2)  Download and install the latest version of {ApplicationData.ProductNameId}.".LocalizeOrDefault() + Environment.NewLine +
							$"(3)  Re-open the project ({ApplicationData.ProductNameId} will automatically upgrade the project).".LocalizeOrDefault());

						// The downgrade choice is offered only when settings allow it or a
						// debugger is attached; otherwise the user can only download an update or
						// close.
						if (ApplicationData.Settings.AllowDowngrade || Debugger.IsAttached)
						{
							var item3 = new TaskDialogButton(String.Format($"{"Download Update".LocalizeOrDefault()}"),
								String.Format($"{"Perform the steps above to upgrade".LocalizeOrDefault()} {ApplicationData.ProductNameId}."));
							var item4 = new TaskDialogButton("Downgrade the project (not recommended).".LocalizeOrDefault(),
								$"Downgrading is meant for {ApplicationData.CompanyNameId} in-house use only.".LocalizeOrDefault() +
								Environment.NewLine + $"{ApplicationData.ProductNameId} may not function properly after downgrading.".LocalizeOrDefault() +
								Environment.NewLine + "Downgrading is only possible with (very) minor version changes.".LocalizeOrDefault(),
								TaskDialogIcon.TaskDialogIconWarning);
							var item5 = new TaskDialog($"{ApplicationData.ProductNameId} Upgrade Required.".LocalizeOrDefault(),
								new TaskDialogItemBase[] { item1, item2, item3, item4 });
							// A result of 1001 selects Downgrade; any other result opens the
							// update page and cancels validation.
							if ((Int32)item5.Show() == 1001)
							{
								return UpgradeMode.Downgrade;
							}
							else
							{
								ApplicationData.License.LaunchCheckForUpdatesWebPage();
								return UpgradeMode.Cancel;
							}
						}
						else
						{
							var item3 = new TaskDialogButton("Download Update".LocalizeOrDefault());
							var item4 = new TaskDialogButton("Close".LocalizeOrDefault(), TaskDialogIcon.TaskDialogIconWarning);
							var item5 = new TaskDialog($"{ApplicationData.ProductNameId} Upgrade Required.".LocalizeOrDefault(),
								new TaskDialogItemBase[] { item1, item2, item3, item4 });
							// A result of 1000 opens the update page; every result in this branch
							// cancels.
							if ((Int32)item5.Show() == 1000)
							{
								ApplicationData.License.LaunchCheckForUpdatesWebPage();
							}
							return UpgradeMode.Cancel;
						}
					}
					else
					{
						// Fallback when none of the comparisons matched.
						return UpgradeMode.Cancel;
					}
				}
			}

		}

		private enum UpgradeMode
		{
			None, Upgrade, Downgrade, Cancel
		}

		#region Upgrade Document

		/// <summary>
		/// Groups every inner transaction of the upgrade so that one assimilated undo entry
		/// results. On failure the group is disposed while still started, which under the Revit API
		/// rolls back the inner transactions together.
		/// </summary>
		private Boolean UpgradeDocument()
		{
			String desc = $"ElumTools upgrade project from {StartingVersion} to {TargetVersion}.";

			using (var tg = new TransactionGroup(Doc, desc))
			{
				if (tg.Start() != TransactionStatus.Started)
					return false;

				if (UpgradeDocumentInternal())
				{
					// Assimilate merges the committed inner transactions; any status other than
					// Committed counts as a failed upgrade.
					if (tg.Assimilate() != TransactionStatus.Committed)
						return false;

					return true;
				}
				else
				{
					return false;
				}
			}
		}

		/// <summary>
		/// Runs the steps in a fixed order: shared parameters, project info view, settings,
		/// clipping material, working views, version-specific migrations, version-agnostic
		/// refreshes, and last the version stamp. Because the stamp comes last, a failure before it
		/// never records the target version. Exceptions thrown by the steps are caught here, logged
		/// and turned into false.
		/// </summary>
		private Boolean UpgradeDocumentInternal()
		{
			try
			{
				ProgressForm.SetProgress(10, "Initializing shared parameters...".LocalizeOrDefault());
				using SharedParameterManager manager = new SharedParameterManager(Doc);
				// Without an initialized shared parameter file the upgrade stops before any
				// document change is made.
				if (manager.SharedParameterFileIsInitialized)
				{
					RevitTransactionWrapper.InvokeTransaction(Doc,
						() => manager.SetupSharedParametersFile(),
						"Update Project Parameters".LocalizeOrDefault(), "Could not update project paramters.".LocalizeOrDefault());
				}
				else
				{
					throw new Exception("Shared parameter file is not initialized.".LocalizeOrDefault());
				}

				// This runs before the settings step, which writes to the ElumTools project
				// information element that this working view holds.
				CreateProjectInfoView();
				InitializeProjectSettings();
				CreateClippingSolidMaterial();
				CreateWorkingViews();
				UpgradeDocumentVersionSpecific();

				if (!UpgradeDocumentVersionAgnostic())
				{
					ProgressForm.Close();
					return false;
				}

				UpgradeElumToolsVersion();
			}
			catch (Exception e)
			{
				ProgressForm.Close();
				e.Log($"Could not upgrade document from {StartingVersion} to {TargetVersion}.");
				return false;
			}
			return true;
		}

		private void CreateProjectInfoView()
		{
			ProgressForm.SetProgress(20, "Creating project info view...".LocalizeOrDefault());
			var workingViewDrafting = Doc.FindOrCreateWorkingViewDrafting(ElumToolsWorkingView.ProjectInformation);
		}

		private void InitializeProjectSettings()
		{
			ProgressForm.SetProgress(25, "Initializing project settings...".LocalizeOrDefault());
			// Adds default settings only when none are stored, so existing settings survive an
			// upgrade.
			ProjectSettings projectSettings = Doc.ProjectInformationElumTools().ProjectSettings();
			if (projectSettings == null)
			{
				Doc.ProjectInformationElumTools().ProjectSettings(new ProjectSettings());
			}
		}

		private void CreateClippingSolidMaterial()
		{
			ProgressForm.SetProgress(30, "Create clipping solid material...".LocalizeOrDefault());
			var clippingSolidMaterialId = Doc.GetOrCreateClippingSolidMaterialId();
		}

		private void CreateWorkingViews()
		{
			ProgressForm.SetProgress(35, "Creating working view...".LocalizeOrDefault());
			var workingView = Doc.FindOrCreateWorkingView3d(ElumToolsWorkingView.LuminairePlacement);

			ProgressForm.SetProgress(40, "Creating luminaires view...".LocalizeOrDefault());
			var workingView2 = Doc.FindOrCreateWorkingView3d(ElumToolsWorkingView.LuminaireDefinition);
		}
		
		/// <summary>
		/// All migrations here are skipped for unstamped documents, since their gates compare
		/// version numbers. Order matters: storage moves from project information first, then
		/// calculation dependencies, then obsolete calc points, material maps, horticulture layers
		/// and name sync.
		/// </summary>
		private void UpgradeDocumentVersionSpecific()
		{
			ProgressForm.SetProgress(50, "Upgrading by version...".LocalizeOrDefault());
			if (StartingVersionInitialized)
			{
				PerformProjectInformationUpgrade();
				PerformCalculationDependencyUpgrade();
				PerformObsoleteCalcPointsUpgrade();
				PerformMaterialMapRepair();
				PerformHorticultureUpgrade();
				PerformCalcPointNameSyncUpgrade();
			}
		}

		#region 2016.1 Supporting
		/// <summary>
		/// Moves stored data off the Revit project information for two ranges: anything before 2015
		/// up to 2014.8.0.7, and 2015 releases up to 2015.3.0.2. For example, 2015.3.0.1 migrates
		/// and 2015.4 does not.
		/// </summary>
		private void PerformProjectInformationUpgrade()
		{
			// Changing numbers after these project information pieces were moved
			if (StartingVersion.Major < 2015 && StartingVersion <= new Version(2014, 8, 0, 7))
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc,
					() => UpgradeDocumentFromStorageOnProjectInformationToWorkingView(),
					"Upgrade project information storage."))
				{
					throw new Exception($"Could not upgrade document from 2014.8 or earlier.");
				}
			}
			if (StartingVersion.Major == 2015 && StartingVersion <= new Version(2015, 3, 0, 2))
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc,
					() => UpgradeDocumentFromStorageOnProjectInformationToWorkingView(),
					"Upgrade project information storage."))
				{
					throw new Exception($"Could not upgrade document from 2015.3 or earlier.");
				}
			}
		}
		#endregion

		#region 2016.1 Supporting - horticulture addition
		/// <summary>
		/// Converts obsolete dependency data for versions up to 2015.8.0.16, which includes every
		/// earlier major, and for 2016 up to 2016.4.0.3. For example, 2016.5 skips this step.
		/// </summary>
		private void PerformCalculationDependencyUpgrade()
		{
			if (StartingVersion <= new Version(2015, 8, 0, 16))
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc,
					() => UpgradeCalculationDependencyInfo(),
					"Upgrade obsolete calculation dependency info."))
				{
					throw new Exception($"Could not upgrade calc points from 2015.7 or earlier.");
				}
			}
			if (StartingVersion.Major == 2016 && StartingVersion <= new Version(2016, 4, 0, 3))
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc,
					() => UpgradeCalculationDependencyInfo(),
					"Upgrade obsolete calculation dependency info."))
				{
					throw new Exception($"Could not upgrade calc points from 2016.4 or earlier.");
				}
			}
		}

		/// <summary>
		/// Replaces obsolete calc point entities for versions up to 2015.7.0.3 and for 2016 up to
		/// 2016.4.0.3; a failed transaction aborts the whole upgrade through the thrown exception.
		/// </summary>
		private void PerformObsoleteCalcPointsUpgrade()
		{
			if (StartingVersion <= new Version(2015, 7, 0, 3))
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc,
					() => UpgradeObsoleteCalcPoints(),
					"Upgrade obsolete calc points."))
				{
					throw new Exception($"Could not upgrade calc points from 2015.7 or earlier.");
				}
			}
			if (StartingVersion.Major == 2016 && StartingVersion <= new Version(2016, 4, 0, 3))
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc,
					() => UpgradeObsoleteCalcPoints(),
					"Upgrade obsolete calc points."))
				{
					throw new Exception($"Could not upgrade calc points from 2016.4 or earlier.");
				}
			}
		}

		/// <summary>
		/// Rewrites material maps only for the inclusive minor ranges 2017.13–15, 2018.10–12,
		/// 2019.5–7 and 2020.0–1; for example, 2018.11 repairs and 2018.13 does not.
		/// </summary>
		private void PerformMaterialMapRepair()
		{
			if (StartingVersion.Major == 2017 && StartingVersion.Minor >= 13 && StartingVersion.Minor <= 15)
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => RepairMaterialMap(),
					"Upgrade Material Map data"))
				{
					throw new Exception("Could not upgrade Material Map data.  Material Map will need to be specified again.");
				}
			}
			if (StartingVersion.Major == 2018 && StartingVersion.Minor >= 10 && StartingVersion.Minor <= 12)
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => RepairMaterialMap(),
					"Upgrade Material Map data"))
				{
					throw new Exception("Could not upgrade Material Map data.  Material Map will need to be specified again.");
				}
			}
			if (StartingVersion.Major == 2019 && StartingVersion.Minor >= 5 && StartingVersion.Minor <= 7)
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => RepairMaterialMap(),
					"Upgrade Material Map data"))
				{
					throw new Exception("Could not upgrade Material Map data.  Material Map will need to be specified again.");
				}
			}
			if (StartingVersion.Major == 2020 && StartingVersion.Minor >= 0 && StartingVersion.Minor <= 1)
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => RepairMaterialMap(),
					"Upgrade Material Map data"))
				{
					throw new Exception("Could not upgrade Material Map data.  Material Map will need to be specified again.");
				}
			}
		}

		/// <summary>
		/// Adds the horticulture layer for every version through 2017, 2018 minor 13 or lower, 2019
		/// up to 2019.9.0.9 and 2020 up to 2020.3.0.2.
		/// </summary>
		private void PerformHorticultureUpgrade()
		{
			if (StartingVersion.Major <= 2017)
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => EnableHorticultureCalcPointsLayer(),
					"Enable Horticulture Calculation Points Layer."))
				{
					throw new Exception("Could not enable horticulture calc points layer.");
				}
			}
			if (StartingVersion.Major == 2018 && StartingVersion.Minor <= 13)
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => EnableHorticultureCalcPointsLayer(),
					"Enable Horticulture Calculation Points Layer."))
				{
					throw new Exception("Could not enable horticulture calc points layer.");
				}
			}
			if (StartingVersion.Major == 2019 && StartingVersion <= new Version(2019, 9, 0, 9))
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => EnableHorticultureCalcPointsLayer(),
					"Enable Horticulture Calculation Points Layer."))
				{
					throw new Exception("Could not enable horticulture calc points layer.");
				}
			}
			if (StartingVersion.Major == 2020 && StartingVersion <= new Version(2020, 3, 0, 2))
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => EnableHorticultureCalcPointsLayer(),
					"Enable Horticulture Calculation Points Layer."))
				{
					throw new Exception("Could not enable horticulture calc points layer.");
				}
			}
		}

		/// <summary>
		/// Runs for every version through 2018 and for 2019 below minor 12, 2020 below minor 6 and
		/// 2021 below minor 3; later versions are assumed to store the sync option already.
		/// </summary>
		private void PerformCalcPointNameSyncUpgrade()
		{
			if (StartingVersion.Major <= 2018)
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => SetCalcPointNameSyncField(),
					"Initialize calculation points name synchronization."))
				{
					throw new Exception("Could not initialize calculation points name synchronization");
				}
			}
			if (StartingVersion.Major == 2019 && StartingVersion.Minor < 12)
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => SetCalcPointNameSyncField(),
					"Initialize calculation points name synchronization."))
				{
					throw new Exception("Could not initialize calculation points name synchronization");
				}
			}
			if (StartingVersion.Major == 2020 && StartingVersion.Minor < 6)
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => SetCalcPointNameSyncField(),
					"Initialize calculation points name synchronization."))
				{
					throw new Exception("Could not initialize calculation points name synchronization");
				}
			}
			if (StartingVersion.Major == 2021 && StartingVersion.Minor < 3)
			{
				if (!RevitTransactionWrapper.InvokeTransaction(Doc, () => SetCalcPointNameSyncField(),
					"Initialize calculation points name synchronization."))
				{
					throw new Exception("Could not initialize calculation points name synchronization");
				}
			}
		}

		/// <summary>
		/// Selects simple definitions whose name differs from the default name (a null counts as
		/// empty) and that have associated boundary elements. If the user declines, each of them
		/// gets its sync-name option turned off; if the user accepts, nothing is changed here.
		/// </summary>
		private void SetCalcPointNameSyncField()
		{
			var outOfSyncCalcPoints = Doc.GetCalcPointsDefinitions()
				.Where(x => x.CalcPointsDefinition is SimpleDefinition && (x.CalcPointsDefinition.Name ?? "") != (x.GetDefaultName() ?? "") && !x.AssociatedBoundaryElements.IsNullOrEmptyValrefen());

			var confirm = ConfirmCalcPointNameSync(outOfSyncCalcPoints);

			if (!confirm)
			{
				foreach (var item in outOfSyncCalcPoints)
				{
					SimpleDefinition def = (SimpleDefinition)item.CalcPointsDefinition;
					// Definitions and options are replaced through With* copies and assigned back,
					// rather than edited in place.
					item.CalcPointsDefinition = def.WithOptions(def.Options.WithSyncName(false));
				}
			}
		}

		/// <summary>
		/// Returns true without a dialog when there is nothing to list. Otherwise it hides the
		/// progress form, shows a Revit task dialog and restores the form afterwards. Only the
		/// first command link confirms; closing the dialog counts as declining.
		/// </summary>
		private Boolean ConfirmCalcPointNameSync(IEnumerable<CalcPointsDefinitionInstance> calcPoints)
		{
			if (calcPoints.IsNullOrEmptyValrefen())
				return true;

			const Int32 maxWithGap = 12;

			ProgressForm.Hide();

			Boolean confirmed = false;

			using (var dialog = new Autodesk.Revit.UI.TaskDialog("Synchronize Calculation Point Name".LocalizeOrDefault()))
			{
				String indent = Microsoft.VisualBasic.Strings.Space(8);

				dialog.MainInstruction = "The following Calculation Point Names are out of sync with their associated model elements:".LocalizeOrDefault();

				// Names are sorted and indented once. For 12 or fewer names a second indent is
				// added and each sits on its own line; a longer list stays single-indented and is
				// joined by semicolons to keep the dialog short.
				List<String> names = calcPoints.Select(x => x.CalcPointsDefinition.Name).OrderBy(s => s).Select(s => indent + s).ToList();

				if (names.Count <= maxWithGap)
				{
					names = names.Select(s => indent + s).ToList();
				}

				String mainContent = "Calculation Points:".LocalizeOrDefault();
				mainContent += Environment.NewLine;
				mainContent += Environment.NewLine + String.Join(names.Count <= maxWithGap ? Environment.NewLine : ";", names);
				mainContent += Environment.NewLine;

				dialog.MainContent = mainContent;

				dialog.AddCommandLink(Autodesk.Revit.UI.TaskDialogCommandLinkId.CommandLink1, "Synchronize Calculation Point Names".LocalizeOrDefault(), "Calculation Point Names will update to match their associated model elements.".LocalizeOrDefault());
				dialog.AddCommandLink(Autodesk.Revit.UI.TaskDialogCommandLinkId.CommandLink2, "Do Not Synchronize Calculation Point Names".LocalizeOrDefault(), "Calculation Point Names will remain unchanged.".LocalizeOrDefault());

				if (dialog.Show() == Autodesk.Revit.UI.TaskDialogResult.CommandLink1)
				{
					confirmed = true;
				}
			}

			ProgressForm.Show();
			ProgressForm.Refresh();

			return confirmed;
		}

		#endregion

		/// <summary>
		/// Runs three transactions in order. The first two abort the upgrade by throwing. The
		/// luminaire step instead shows its own message, sets ErrorMessageShown and returns false,
		/// so Validate ends with LimitedCommandAccess.
		/// </summary>
		private bool UpgradeDocumentVersionAgnostic()
		{
			if (!RevitTransactionWrapper.InvokeTransaction(Doc,
				() =>
				{
					// A false result from the family refresh is raised inside the action, so it
					// ends in the same exception as a failed transaction.
					if (!UpgradeCalcPointsFamilies())
						throw new Exception("Could not upgrade document calculation points family.");
				},
				"UpgradeCalcPointsFamilies"))
			{
				throw new Exception("Could not upgrade document calculation points family.");
			}
			
			if (!RevitTransactionWrapper.InvokeTransaction(Doc,
				() =>
				{
					LoadAdditianalFamilies();
				},
				"Load Families"))
			{
				throw new Exception("Could not load additional families.");
			}

			// Update Finder Luminaire shared parameters
			if (!RevitTransactionWrapper.InvokeTransaction(Doc,
				() =>
				{
					InitializeLuminaireSharedParameters();
				},
				"InitializeLuminaireSharedParameters"))
			{
				RevitMessages.CannotEditLuminairesMessage();
				ErrorMessageShown = true;
				return false;
			}

			return true;
		}

		/// <summary>
		/// Writes TargetVersion as the document's version; this is the last upgrade step, and a
		/// failed transaction aborts the upgrade.
		/// </summary>
		private void UpgradeElumToolsVersion()
		{
			if (!RevitTransactionWrapper.InvokeTransaction(Doc,
				() =>
				{
					SetElumToolsVersion(TargetVersion);
				},
				"SetElumToolsVersion"))
			{
				throw new Exception($"Could not upgrade document version to {TargetVersion}");
			}
		}

		/// <summary>
		/// Moves settings, material map, category material map and calculation dependencies from
		/// the Revit project information to the ElumTools project information. Each old value is
		/// cleared first, and a new value is written only when a value existed.
		/// </summary>
		private void UpgradeDocumentFromStorageOnProjectInformationToWorkingView()
		{
			ProgressForm.SetProgress("Upgrading project settings storage...".LocalizeOrDefault());

			// Project setting storage
			var projectSettings = Doc.ProjectInformation.ProjectSettings();
			Doc.ProjectInformation.ProjectSettings(null);
			if (projectSettings != null)
				Doc.ProjectInformationElumTools().ProjectSettings(projectSettings);

			var materialMap = Doc.ProjectInformation.MaterialMap();
			Doc.ProjectInformation.MaterialMap(false, null);
			if (materialMap != null)
				Doc.ProjectInformationElumTools().MaterialMap(false, materialMap);

			var categoryMaterialMap = Doc.ProjectInformation.CategoryMaterialMap();
			Doc.ProjectInformation.CategoryMaterialMap(false, null);
			if (categoryMaterialMap != null)
				Doc.ProjectInformationElumTools().CategoryMaterialMap(false, categoryMaterialMap);

			var projectCalcDependencies = Doc.ProjectInformation.CalculationDependencies();
			Doc.ProjectInformation.CalculationDependencies(null);
			if (projectCalcDependencies != null)
				Doc.ProjectInformationElumTools().CalculationDependencies(projectCalcDependencies);
		}

		/// <summary>
		/// Reads each map with the first argument true and writes it back with false, so the stored
		/// form is rewritten from what was read.
		/// </summary>
		private void RepairMaterialMap()
		{
			var materialMap = Doc.ProjectInformationElumTools().MaterialMap(true);
			Doc.ProjectInformationElumTools().MaterialMap(false, materialMap);

			var categoryMaterialMap = Doc.ProjectInformationElumTools().CategoryMaterialMap(true);
			Doc.ProjectInformationElumTools().CategoryMaterialMap(false, categoryMaterialMap);
		}

		/// <summary>
		/// Definitions with no calc points definition are skipped. Layers.Add returns the new layer
		/// set, which WithLayers applies to a new definition that is then assigned back.
		/// </summary>
		private void EnableHorticultureCalcPointsLayer()
		{
			var definitions = Doc.GetCalcPointsDefinitions();
			foreach (var definition in definitions)
			{
				if (definition.CalcPointsDefinition != null)
				{
					var layers = definition.CalcPointsDefinition.Layers.Add(CalculationMode.Horticulture.ToString());
					definition.CalcPointsDefinition = definition.CalcPointsDefinition.WithLayers(layers);
				}
			}
		}

		/// <summary>
		/// Converts every element that carries the obsolete calc points entity. Only planar grids
		/// get a new definition, but the obsolete entity is cleared on every such element.
		/// Afterwards the three old planar grid families are unloaded.
		/// </summary>
		private void UpgradeObsoleteCalcPoints()
		{
			List<Element> obsoleteElements = FindAllObsoleteCalcPointsElements();

			foreach (var element in obsoleteElements)
			{
				var calcPoints = element.CalcPointsEntity_Obsolete();

				if (calcPoints is Valrefen.Core.Obsolete.CalcPoints.PlanarCalcPointGrid)
				{
					UpgradeObsoleteCalcPoints(element, (Valrefen.Core.Obsolete.CalcPoints.PlanarCalcPointGrid)element.CalcPointsEntity_Obsolete());
				}

				element.CalcPointsEntity_Obsolete(null);
			}

			Doc.UnloadSymbolFamily(Doc.GetCalcPointsSymbol(CalcPointsFamilyKind.PlanarGrid));
			Doc.UnloadSymbolFamily(Doc.GetCalcPointsSymbol(CalcPointsFamilyKind.PlanarGridWithDescription));
			Doc.UnloadSymbolFamily(Doc.GetCalcPointsSymbol(CalcPointsFamilyKind.PlanarGridWithMeter));
		}

		/// <summary>
		/// Rooms and spaces get a new level-hosted calc points instance, and those with no location
		/// are skipped. A family instance is re-typed to the face-hosted origin symbol and reused
		/// in place. After a successful conversion of a spatial element, calculations that referred
		/// to the element are re-pointed to the new instance.
		/// </summary>
		private void UpgradeObsoleteCalcPoints(Element element, Valrefen.Core.Obsolete.CalcPoints.PlanarCalcPointGrid obsoleteCalcPoints)
		{
			FamilySymbol newSymbol = Doc.GetOrLoadCalcPointsSymbol(CalcPointsFamilyKind.FaceHostedOrigin);

			FamilyInstance instance = null;
			if (element is SpatialElement)
			{
				if (element.Location == null)
					// element has no Room.Location infomation skip it.
					return;

				Valrefen.Revit.BoundaryElement boundaryElement = Valrefen.Revit.BoundaryElement.Create(new ElementInfo(element), false);
				instance = AddEditCalcPoints.PlaceNewLevelHostedInstance(Doc, boundaryElement);
			}
			else if (element is FamilyInstance)
			{
				instance = (FamilyInstance)element;
				instance.Symbol = newSymbol;
			}

			CalcPointsDefinitionInstance newCalcPoints = CalcPointsDefinitionInstance.Create(instance);

			if (UpgradeObsoleteCalcPointsInstance(newCalcPoints, obsoleteCalcPoints, element))
			{
				if (element is SpatialElement)
				{
					Manager.UpdateCalcPointsInstanceId(element.UniqueId, newCalcPoints.Instance.UniqueId);
				}
			}
		}

		private List<Element> FindAllObsoleteCalcPointsElements()
		{
			using (FilteredElementCollector collector = new FilteredElementCollector(Doc))
			{
				// The storage filter keeps only elements that hold an entity of the obsolete calc
				// points schema.
				collector.WherePasses(new ExtensibleStorageFilter(Valrefen.Revit.ExtensibleStorage.CalcPointsEntitySchema_Obsolete.GUID));
				return collector.ToList();
			}
		}

		// This upgrade is not as clean as as we would like, but it should work for the calc point results.
		// A drawback is that the obsolete model will not be converted so we will not be able to recalculate the results.
		// However it is also unlikely, that this part of the model changed, so this should not be a problem in most cases.
		private Boolean UpgradeObsoleteCalcPointsInstance(CalcPointsDefinitionInstance instance,
			Valrefen.Core.Obsolete.CalcPoints.PlanarCalcPointGrid grid, Element element)
		{
			try
			{
				// Face-hosted instances take their host's planar geometry. Other instances take
				// the element's boundary, or failing that a 10 by 10 rectangle at the grid origin
				// using the grid normal, so that a definition can still be built.
				Region3 geom = null;
				if (instance.IsFaceHosted)
				{
					geom = instance.HostInfo?.GetPlanarGeometry(null);
				}
				else
				{
					geom = Valrefen.Revit.BoundaryElement.Create(new ElementInfo(element), false)?.Boundary;
					if (geom == null)
					{
						geom = new Region3(element.UniqueId, new List<Surface3>() { new Surface3(Polygon3.CreateRectangle(10, 10, grid.Origin)) }, grid.Normal);
					}
				}

				var simpleGeom = new SimpleGeometry((new Region3[] { geom }).WhereNotNullValrefen());

				// The old meter aiming is parsed by name, with Normal as the fallback. The tilt is
				// negated when building the new direction, and the offsets and boundary flags are
				// copied straight from the grid.
				var regionOptions = new RegionOptions(new Valrefen.Core.Vector2(grid.SpacingU, grid.SpacingV),
					new MeterAimingOptions(grid.MeterAiming.ToString().ParseEnumOrDefault<Valrefen.Core.CalcPoints.MeterAimingMode>(MeterAimingMode.Normal),
					new OrientTiltZenith(grid.MeterDirection.Orient, -grid.MeterDirection.Tilt).Direction),
					new Valrefen.Core.Vector3(grid.OffsetU, grid.OffsetV, grid.GridOffset), grid.BoundaryOffset, grid.Rotation,
					true, grid.Center, grid.IncludePointsInHoles, grid.IncludePointsOnBoundaries);

				var lineOptions = new LineOptions(grid.SpacingU);
				var options = new SimpleOptions(regionOptions, lineOptions);

				// The new definition enables four calculation modes as layers, whichever modes the
				// old grid had calculated.
				var calc = CalculationMode.HorizontalIlluminance | CalculationMode.VerticalIlluminance | CalculationMode.Luminance | CalculationMode.Horticulture;
				var definition = new SimpleDefinition(grid.Name, instance.Instance.UniqueId, calc.GetEnumFlags().Select(mode => mode.ToString()), Metric.Illuminance, simpleGeom, options);

				Series newSeries = null;
				var seriesResults = new List<SeriesResult>();
				var modesToUpgrade = new[] { Valrefen.Core.Obsolete.CalcPoints.CalcPointsMode.Default, Valrefen.Core.Obsolete.CalcPoints.CalcPointsMode.Daylighting, Valrefen.Core.Obsolete.CalcPoints.CalcPointsMode.Emergency };

				// Results are carried over only for modes whose point positions equal the newest
				// calculated set, so that every result shares one series.
				Valrefen.Core.Obsolete.CalcPoints.CalcPointSet latestPointSet = GetCalcPointSetWithNewestCalculatedResults(grid, modesToUpgrade);

				foreach (var mode in modesToUpgrade)
				{
					// This loop makes sure the grid matches the grid for the latest point set calculated but only upgrades the calculated modes.
					grid.Mode = mode;
					// Setting grid.Mode changes which point set, status and timestamp the grid
					// returns below.
					Valrefen.Core.Obsolete.CalcPoints.CalcPointSet set = grid.CalcPoints;
					if (set == null)
					{
						continue;
					}
					else if (grid.Status != Valrefen.Core.Obsolete.CalcPoints.CalcPointsStatus.Calculated)
					{
						continue;
					}
					else if (!AreGridsEqual(grid.CalcPoints.Points, latestPointSet.Points))
					{
						continue;
					}

					var singleModePoints = set.Points.Cast<Valrefen.Core.Obsolete.CalcPoints.IlluminanceCalcPoint>();

					if (newSeries == null)
					{
						// The series is built once, from the newest set's positions, the first
						// time a mode qualifies.
						newSeries = new Series("Region_0", definition.Id,
							latestPointSet.Metric, latestPointSet.Points.Cast<Valrefen.Core.Obsolete.CalcPoints.IlluminanceCalcPoint>().Select(p => p.Position),
							latestPointSet.MeterAiming, latestPointSet.MeterDirection);
					}

					// Each qualifying mode adds three results (total, direct and interreflected
					// illuminance), so with two qualifying modes six results are stored.
					seriesResults.Add(new SeriesResult(singleModePoints.Select(p => p.Total), Metric.Illuminance.ToString(), newSeries.Id, definition.Id, grid.CalculationId, mode.ToString(), Metric.Illuminance, grid.CalculatedUtc.Value));
					seriesResults.Add(new SeriesResult(singleModePoints.Select(p => p.Direct), Metric.DirectIlluminance.ToString(), newSeries.Id, definition.Id, grid.CalculationId, mode.ToString(), Metric.DirectIlluminance, grid.CalculatedUtc.Value));
					seriesResults.Add(new SeriesResult(singleModePoints.Select(p => p.Interreflected), Metric.InterreflectedIlluminance.ToString(), newSeries.Id, definition.Id, grid.CalculationId, mode.ToString(), Metric.InterreflectedIlluminance, grid.CalculatedUtc.Value));
				}

				instance.CalcPointsDefinition = definition;
				// If no mode qualified, newSeries stays null and is filtered out, which leaves an
				// empty series group and an empty result group.
				instance.CalcPointsSeries = new SeriesGroup((new Series[] { newSeries }).WhereNotNullValrefen());
				instance.CalcPointsResults = new ResultGroup(seriesResults);
				instance.UpdateResultsParameters(false);
			}
			catch (Exception e)
			{
				e.Log($"Could not convert obsolete calc points:  {grid.Name}.");
				return false;
			}

			return true;
		}

		/// <summary>
		/// Returns false when either list is null or the counts differ. Otherwise it compares
		/// positions index by index, so the same points in a different order count as different.
		/// </summary>
		private Boolean AreGridsEqual(Valrefen.Core.Obsolete.CalcPoints.CalcPointsList grid1, Valrefen.Core.Obsolete.CalcPoints.CalcPointsList grid2)
		{
			if (grid1 == null || grid2 == null)
				return false;

			if (grid1.Count != grid2.Count)
				return false;

			for (Int32 i = 0; i <= grid1.Count - 1; i++)
			{
				if (grid1[i].Position != grid2[i].Position)
				{
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Starts from the set of the grid's current mode and switches to another mode's set only
		/// when its timestamp is strictly later. A nullable comparison with a null side is false,
		/// so the second clause lets a dated set replace an undated start. For example, from null,
		/// with Default at t1 and Daylighting at t2 later than t1, the Daylighting set is returned.
		/// On return the grid is left in the last mode of the array.
		/// </summary>
		private Valrefen.Core.Obsolete.CalcPoints.CalcPointSet GetCalcPointSetWithNewestCalculatedResults(Valrefen.Core.Obsolete.CalcPoints.PlanarCalcPointGrid grid,
			Valrefen.Core.Obsolete.CalcPoints.CalcPointsMode[] modes)
		{
			Valrefen.Core.Obsolete.CalcPoints.CalcPointSet returnSet = grid.CalcPoints;
			DateTime? newestDate = grid.CalculatedUtc;

			foreach (Valrefen.Core.Obsolete.CalcPoints.CalcPointsMode mode in modes)
			{
				grid.Mode = mode;
				Valrefen.Core.Obsolete.CalcPoints.CalcPointSet set = grid.CalcPoints;
				if (grid.CalculatedUtc > newestDate || (grid.CalculatedUtc.HasValue && !newestDate.HasValue))
				{
					newestDate = grid.CalculatedUtc;
					returnSet = grid.CalcPoints;
				}
			}

			return returnSet;
		}

		/// <summary>
		/// Does nothing when no obsolete dependency data exists. Otherwise each dependency set is
		/// merged into an existing calculation with the same Id (a null counts as empty) and a
		/// matching or None mode, or into a new calculation. Each result is saved, and the obsolete
		/// storage is then cleared.
		/// </summary>
		private void UpgradeCalculationDependencyInfo()
		{
			var calculationDepencencies = Valrefen.Revit.Obsolete.ProjectCalculationDependencies.GetProjectCalculationDependencies(Doc);
			if (calculationDepencencies == null)
				return;

			Dictionary<String, CalculationInfo> calculations = Manager.FindAllCalculations();

			foreach (Valrefen.Revit.Obsolete.CalculationDependencySet dependencySet in calculationDepencencies.DependencySets)
			{
				CalculationInfo calculation = null;

				foreach (var calc in calculations)
				{
					if (calc.Value is not null && (calc.Value.Id ?? "") == (dependencySet.CalculationId ?? ""))
					{
						// Fix for versions with the wrong data type. It is important this match by Id and Mode so 
						// Calculations that would be in the old data structure twice match properly.
						if (calc.Value.Mode == dependencySet.CalculationMode || calc.Value.Mode == CalculationMode.None)
						{
							calculation = calc.Value;
							// The mode is overwritten with the dependency set's mode, which also
							// fills in calculations stored with None.
							calculation.Mode = dependencySet.CalculationMode;
							break;
						}
					}
				}

				if (calculation == null)
				{
					calculation = new CalculationInfo();
					calculation.Id = dependencySet.CalculationId;
					calculation.Mode = dependencySet.CalculationMode;
				}

				UpgradeCalculationDependencies(dependencySet, calculation);

				// Save calculation
				Manager.SaveCalculation(calculation, true);
			}

			// Clear Obsolete Values
			Doc.ProjectInformationElumTools().CalculationDependencies(null);
		}

		/// <summary>
		/// The calc point instance ids come from the set's results. Dependencies are split by
		/// whether the element is a SpatialElement: spatial ids become originating elements, and
		/// the first one supplies a missing name; the rest become included elements. A kind with no
		/// members leaves its previous set unchanged.
		/// </summary>
		private static void UpgradeCalculationDependencies(Valrefen.Revit.Obsolete.CalculationDependencySet dependencySet, CalculationInfo calculation)
		{
			calculation.DependencyInfo.CalcPointsInstanceIds = new HashSet<String>(dependencySet.CalculationResults.Select(q => q.UniqueId));

			var groupedDependencies = dependencySet.Dependencies.GroupBy(e => !(e.Element as SpatialElement == null)).ToList();

			foreach (var grp in groupedDependencies)
			{
				if (grp.Key == true) // Spatial
				{
					calculation.DependencyInfo.OriginatingElementIds = new HashSet<String>(grp.Select(q => q.UniqueId));

					if (String.IsNullOrEmpty(calculation.Name))
						calculation.Name = grp.FirstOrDefault()?.Element?.Name;
				}
				else
				{
					calculation.DependencyInfo.IncludedElementIds = new HashSet<ElumToolsElementId>(grp);
				}
			}
		}

		/// <summary>
		/// Stops at the first family that fails to refresh. Only after both refresh does it rewrite
		/// the definition and results parameters of every calc points instance.
		/// </summary>
		private bool UpgradeCalcPointsFamilies()
		{
			if (!Doc.RefreshCalcPointsFamily(CalcPointsFamilyKind.ProFileGrid))
				return false;

			if (!Doc.RefreshCalcPointsFamily(CalcPointsFamilyKind.FaceHostedOrigin))
				return false;

			var calcPointsDefinitions = Doc.GetCalcPointsDefinitions();
			foreach (var item in calcPointsDefinitions)
			{
				item.UpdateDefinitionParameters();
				item.UpdateResultsParameters(false);
			}

			return true;
		}

		/// <summary>
		/// Loads the two line-grid families and always returns true.
		/// </summary>
		private bool LoadAdditianalFamilies()
		{
			Doc.LoadCalcPointsFamily(CalcPointsFamilyKind.LineGridUserDefinedByOrigin);
			Doc.LoadCalcPointsFamily(CalcPointsFamilyKind.LineGridUserDefinedByOriginWithDescription);

			return true;
		}

		/// <summary>
		/// Grouped luminaire instances are skipped. Every luminaire type is processed, with its
		/// internal photometric data initialized before its parameters are validated. An exception
		/// from any of these calls ends the step, which then shows the cannot-edit message.
		/// </summary>
		private void InitializeLuminaireSharedParameters()
		{
			ProgressForm.SetProgress(70, "Initializing luminaire shared parameters...".LocalizeOrDefault());

			var luminaires = Doc.GetLuminaireFamilyInstances();
			foreach (LuminaireFamilyInstance luminaire in luminaires)
			{
				// Do not update group memebers
				// User must edit luminaires before the groups are lost.
				if (luminaire.Instance.GroupId == ElementId.InvalidElementId)
				{
					// This can error out.  DB.P.FF returns null for the PhotometricFileName parameter.
					// This is an OK error because the new version will update the parameter data in the Updater
					luminaire.ValidateSharedParameters();
				}
			}

			var luminaireTypes = Doc.GetLuminaireFamilySymbols();
			foreach (LuminaireFamilySymbol symbol in luminaireTypes)
			{
				// This can error out.  DB.P.FF returns null for the PhotometricFileName parameter.
				// This is an OK error because the new version will update the parameter data in the Updater
				symbol.InitializeInternalPhotometricFileAndData();
				symbol.ValidateSharedParameters();
			}
		}

		#region Miscellaneous

		/// <summary>
		/// Makes sure the ElumTools project information exists, then appends the new version with
		/// the current UTC time. A document with no version history first gets StartingVersion with
		/// DateTime.MinValue, so upgrading 2019.5 to 2021.3 stores two entries. Any exception
		/// returns false.
		/// </summary>
		private Boolean SetElumToolsVersion(System.Version version)
		{
			ProgressForm.SetProgress(90, "Setting version...".LocalizeOrDefault());
			try
			{
				if (Doc.ProjectInformationElumTools() == null)
				{
					// Creates a new one
					var workingView = Doc.FindOrCreateWorkingViewDrafting(ElumToolsWorkingView.ProjectInformation);
				}

				ElumToolsVersionInfo projectVersion = Doc.ProjectInformationElumTools().ProjectVersion();
				if (projectVersion == null)
				{
					projectVersion = new ElumToolsVersionInfo();
					projectVersion.Versions.Add((new ElumToolsVersionInfo.VersionInfo() { Version = StartingVersion, TimeStampUtc = DateTime.MinValue }));
				}

				projectVersion.Versions.Add((new ElumToolsVersionInfo.VersionInfo() { Version = version, TimeStampUtc = DateTime.UtcNow }));

				Doc.ProjectInformationElumTools().ProjectVersion(projectVersion);

				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// Succeeds only when the document's version equals the installed file version. It restores
		/// missing project settings, then registers the four updaters once per document, using the
		/// UpdatersRegistered flag so that repeated validation does not add them again. A version
		/// mismatch or an exception returns false.
		/// </summary>
		private Boolean ElumToolsInitializeDocumentInfo()
		{
			try
			{
				ProgressForm.SetProgress(95, "Initializing project information...".LocalizeOrDefault());
				if (Doc.ElumToolsVersion() == AssemblyData.FileVersion)
				{
					// Not sure what the root cause is that some documents (on upgrade) are not retaining the project information data
					var projectSettings = Doc.ProjectInformationElumTools().ProjectSettings();
					if (projectSettings == null)
						Doc.ProjectInformationElumTools().ProjectSettings(new ProjectSettings());

					// Required as part of Revit document event-handlers
					var docInfo = ElumToolsDocumentInfo.GetOrCreate(Doc);
					if (!docInfo.UpdatersRegistered)
					{
						RegisterUpdaters();
						docInfo.UpdatersRegistered = true;
					}

					return true;
				}
				else
				{
					return false;
				}
			}
			catch (Exception e)
			{
				ProgressForm.Close();
				e.Log("{0} failed to initialize document info.", ApplicationData.ProductNameId);
				return false;
			}
		}

		/// <summary>
		/// Registers the photometric file, luminaire shared parameter, calc points invalidation and
		/// calculation element updaters for this document.
		/// </summary>
		private void RegisterUpdaters()
		{
			ElumToolsUpdater.RegisterUpdater(Doc, new LuminairePhotometricFileUpdater());
			ElumToolsUpdater.RegisterUpdater(Doc, new LuminaireSharedParametersUpdater());
			ElumToolsUpdater.RegisterUpdater(Doc, new CalcPointsInvalidationUpdater());
			ElumToolsUpdater.RegisterUpdater(Doc, new CalculationElementUpdater());
		}

		#endregion

		#endregion

		#endregion
	}
}
