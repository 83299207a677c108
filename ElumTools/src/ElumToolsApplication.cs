/*
 * Startup checks the installation, initializes licensing and culture, builds the add-in's ribbon
 * tab and subscribes to application and document events. From then on the event handlers drive
 * everything. Idling renews the license, runs the calculation task manager and finishes pending
 * projected-points work. Document and view events call RefreshUI, which reads the active view's
 * mode, light component and metric and updates the static ribbon controls stored at startup.
 * Public static fields carry state between projected-points commands, DocumentChanged and the idle
 * handlers, and RefreshUI needs the ribbon to be built first.
 */
using ElumTools.Extensions.RibbonUI;
using ElumTools.Infrastructure;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Helios;
using Valrefen.Licensing;
using Valrefen.Revit;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Threading;
using System.Windows;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Events;
using Autodesk.Revit.Exceptions;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Events;
using DialogResult = System.Windows.Forms.DialogResult;
namespace ElumTools
{
	/// <summary>
	/// Every ribbon panel and button this class later changes is kept in a static field, so the
	/// static RefreshUI methods can reach them once OnStartup has built them.
	/// </summary>
	[Transaction(TransactionMode.Manual)]
	[SupportedOSPlatform("windows")]
	public class ElumToolsApplication : IExternalApplication
	{
		/// <summary>
		/// AppDomain.AssemblyResolve handler registered in OnStartup. It only returns an assembly
		/// already loaded in the requesting domain, matched first by exact full name and then by
		/// simple name alone. So a request for version 2.0 of an assembly whose 1.0 is loaded gets
		/// the 1.0 copy. It loads nothing from disk and returns null when nothing matches or the
		/// search throws, and the runtime then reports its usual load failure.
		/// </summary>
		private Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
		{
			try
			{
				// XmlSerializer probes for optional pre-generated ".XmlSerializers" assemblies;
				// returning null at once ends that probe without scanning the loaded assemblies.
				if (args.Name.Contains(".XmlSerializers"))
					return null;

				AppDomain currentDomain = (AppDomain)sender;

				// Both checks run on each assembly in turn, so an earlier loaded assembly whose
				// simple name matches is returned before a later one that matches the full name
				// exactly.
				foreach (Assembly assembly in currentDomain.GetAssemblies())
				{
					if (assembly.FullName == args.Name)
						return assembly;

					// Parsing the requested name with AssemblyName can throw on a malformed
					// display name; an exception here only skips this candidate and the loop goes
					// on.
					try
					{
						if (assembly.GetName().Name == new AssemblyName(args.Name).Name)
							return assembly;
					}
					catch
					{

					}
				}

				// No loaded assembly matched, so the request is left to the runtime's normal
				// failure.
				return null;
			}
			catch (System.Exception ex)
			{
				string message = string.Join(
					Environment.NewLine,
					"Could not resolve assembly in the current application domain.",
					 $"Domain:  {((AppDomain)sender).FriendlyName}",
					 $"Assembly:  {args.Name}",
					 $"Exception: {ex.Message}",
					 $"StackTrace: {ex.StackTrace}");
				// The failure is only logged, and the handler returns null instead of throwing, so
				// the caller sees the ordinary load error.
				ex.Log(ExceptionMode.Log, message);

				return null;
			}
		}

		/// <summary>
		/// Countdown of Idling events, set to a positive value outside this class.
		/// ProjectedPointsFormIdleHandler lowers it by one on each idle and reopens the add/edit
		/// form for CachedCalcPointInstances when it reaches zero. Zero means nothing is waiting,
		/// and while it equals exactly 1, DocumentChanged captures filled regions into
		/// NewestRegions.
		/// </summary>
		public static int FormWaitingForRegion;

		/// <summary>
		/// Calc points instances reopened in the form when FormWaitingForRegion reaches zero; each
		/// one must hold a ProjectedDefinition, because the idle handler casts to it.
		/// </summary>
		public static IEnumerable<CalcPointsDefinitionInstance> CachedCalcPointInstances;

		/// <summary>
		/// Filled regions captured by DocumentChanged while a countdown sits at 1. Whichever idle
		/// handler reaches zero consumes them and then sets the field back to null.
		/// </summary>
		public static IEnumerable<FilledRegion> NewestRegions;

		/// <summary>
		/// Lowered by ProjectedPointsCommandIdleHandler; at zero the captured regions go straight
		/// to AddEditCalcPoints.Project and no form is reopened. Both countdowns share
		/// NewestRegions, and the one that reaches zero first takes and clears it.
		/// </summary>
		public static int CommandWaitingForRegion = 0; // Same as above but for a command that can add points to multiple regions.

		/// <summary>
		/// Revit entry point: any exception is logged and turns the result into Failed, otherwise
		/// the result is Succeeded. The resolve handler is in place before the verifier runs, so
		/// any loads the verifier triggers can fall back to it. ApplicationData is initialized
		/// before settings or the license are read, and events are subscribed only after the ribbon
		/// exists, which the static refresh methods depend on.
		/// </summary>
		public Result OnStartup(UIControlledApplication application)
		{
			try
			{
				try
				{
					FileInfo assemblyLocation = new System.IO.FileInfo(AssemblyData.Location);
				}
				catch (Exception ex)
				{
				}

				// Register assembly resolve handler
				AppDomain.CurrentDomain.AssemblyResolve += CurrentDomain_AssemblyResolve;

				// Verify installation completeness
				var verifier = AssemblyLoadVerifier.GetInstance();
				// A false result shows a single dialog, and startup goes on after it is closed,
				// even when critical files are missing.
				bool verified = verifier.VerifyWithDetails();

				if (!verified)
				{
					// Get missing assemblies for diagnostics
					var missingAssemblies = verifier.GetMissingAssemblies();
					// A null missing-file list counts as zero.
					int missingCount = missingAssemblies?.Count ?? 0;
					bool hasCriticalFilesMissing = verifier.HasCriticalFilesMissing();
					var missingCoreFiles = verifier.GetMissingCoreFiles();

					try
					{
						// Build detailed message
						string title;
						string message;

						// Critical files take precedence: the error text lists only the missing
						// core files. The warning text lists every missing file when there are at
						// most ten; for example, 12 missing files give one summary line that
						// points to the debug log.
						if (hasCriticalFilesMissing)
						{
							title = "CRITICAL: ElumTools Installation Incomplete";
							message = $"ElumTools cannot start. {missingCoreFiles.Count} critical file(s) are missing.\n\n";
							message += "Missing critical files:\n";
							foreach (var file in missingCoreFiles)
							{
								message += $"  • {file}\n";
							}

							message += "\nElumTools WILL NOT function correctly and may crash.\n";
							message += "Please REINSTALL ElumTools immediately.\n\n";
							message += "Contact support@vendor.example if the problem persists.";
						}
						else
						{
							title = "ElumTools Installation Warning";
							message = $"ElumTools detected {missingCount} missing file(s).\n\n";

							if (missingCount <= 10)
							{
								message += "Missing files:\n";
								foreach (var file in missingAssemblies)
								{
									message += $"  • {file}\n";
								}
							}
							else
							{
								// Above ten files the names are left out so the dialog stays
								// short.
								message += $"Missing {missingCount} files. Check the debug log for details.\n";
							}

							message += "\nSome features may not work correctly.\n";
							message += "Consider reinstalling ElumTools if you experience issues.";
						}

						// Create TaskDialog
						var dialog = new TaskDialog("ElumTools - Installation Verification")
						{
							MainInstruction = title,
							MainContent = message,
							CommonButtons = TaskDialogCommonButtons.Ok,
							DefaultButton = TaskDialogResult.Ok
						};

						// Set icon based on severity
						if (hasCriticalFilesMissing)
						{
							// The icon follows the same severity test as the title: error for
							// missing critical files, warning otherwise.
							dialog.MainIcon = TaskDialogIcon.TaskDialogIconError;
						}
						else
						{
							dialog.MainIcon = TaskDialogIcon.TaskDialogIconWarning;
						}

						// TaskDialog.Show is modal, so startup waits here until the user closes
						// it. Any exception while building or showing the dialog is swallowed, so
						// the dialog can never stop startup.
						dialog.Show();
					}
					catch (System.Exception dialogEx)
					{
						// Don't fail if dialog fails - just continue
					}
				}
				else
				{
				}

				// Sets up the shared ApplicationData whose Settings, License and ProductNameId the
				// rest of startup and every refresh read. The last argument is a callback that
				// refreshes the licensing panel. RefreshLicensePanel returns early while
				// LicensingPanel is still null, so a callback that fires before the ribbon exists
				// does nothing.
				ApplicationData.Initialize(
					"www.vendor.example/ElumTools",
					"ElumTools",
					"00000000-0000-0000-0000-000000000000",
					AssemblyData.FileVersion,
					AssemblyData.Location,
					LicensedProduct.ElumTools,
					RenewalMode.AsNeeded,
					x => RefreshLicensePanel(ApplicationData.License)
				);

				// EnumResourceConverterModule.Culture is set here, before any ribbon text or enum
				// resource string is built.
				SetSupportedCulture();

				// Points enum resource conversion at the core library's resource table before any
				// enum is turned into ribbon text.
				EnumResourceConverterModule.ResourceManager = Valrefen.Core.Properties.Resources.ResourceManager;

				// The separate test tab is built only when the ShowTestCommands setting is on or a
				// debugger is attached.
				if (ApplicationData.Settings.ShowTestCommands || Debugger.IsAttached)
					CreateTestUI(application);

				// Localization is off while the ribbon is built and the license panel gets its
				// first refresh, then switched back on; RefreshUIInternal toggles the same flag
				// around each refresh.
				EnumResourceConverterModule.LocalizeResources = false;

				// Builds every production panel and fills the static control fields that the
				// refresh methods and event handlers below use.
				CreateLightingAnalysisUI(application);

				// First refresh that actually does something, since LicensingPanel and its buttons
				// now exist.
				RefreshLicensePanel(ApplicationData.License);

				EnumResourceConverterModule.LocalizeResources = true;

				// Idling runs the license renewal, the task manager and the projected-points
				// countdowns.
				application.Idling += Idling;
				// DocumentChanged captures new filled regions for the countdowns and refreshes the
				// ribbon after each change.
				application.ControlledApplication.DocumentChanged += DocumentChanged;
				application.ControlledApplication.DocumentCreated += DocumentCreated;
				application.ControlledApplication.DocumentOpened += DocumentOpened;
				application.ControlledApplication.DocumentClosing += DocumentClosing;
				application.ControlledApplication.DocumentSavedAs += DocumentSaveAs;
				application.ControlledApplication.DocumentSynchronizingWithCentral += DocumentSynchronizingWithCentral;
				// ViewActivated keeps the mode, metric and results controls in step with the newly
				// active view.
				application.ViewActivated += ViewActivated;
				// The verifier singleton is released on the success path here and on the failure
				// path below.
				AssemblyLoadVerifier.DisposeInstance();
			}
			catch (System.Exception ex)
			{
				if (ex.InnerException != null)
				{
				}

				// Startup may have stopped partway, so the ribbon can be partly built when Failed
				// is returned.
				AssemblyLoadVerifier.DisposeInstance();
				ex.Log("Failed to initialize {0} application.", ApplicationData.ProductNameId);
				return Result.Failed;
			}

			return Result.Succeeded;
		}
		/// <summary>
		/// Picks the culture EnumResourceConverterModule uses. A current UI culture whose
		/// lowercased three-letter ISO language name is "enu" or "deu" is kept; any other name is
		/// replaced with en-US.
		/// </summary>
		private void SetSupportedCulture()
		{
			switch (Thread.CurrentThread.CurrentUICulture.ThreeLetterISOLanguageName.ToLower())
			{
				case "enu":
				case "deu":
					EnumResourceConverterModule.Culture = Thread.CurrentThread.CurrentUICulture;
					break;

				default:
					EnumResourceConverterModule.Culture = new System.Globalization.CultureInfo("en-US"); // Culture names copied from HR_Cultures.cpp	
					break;
			}
		}
		private void DummyZip()
		{
			// The Sevenzip nuget package can have problems if another Revit addin loads 7z.dll first.
			// Do this compression early to help prevent such problems proactively.	
			try
			{
				var text = "The Sevenzip nuget package can have problems if another Revit addin loads 7z.dll first. Do this compression early to help prevent such problems proactively.";
				// The compressed result is discarded, because only the act of compressing once
				// matters here.
				var base64 = Valrefen.Core.Compression7Z.Compress(text, Valrefen.Core.Compression7Z.Options.ArithmeticCoder);
			}
			catch (Exception ex)
			{
				// Failure is only logged, so a compression problem never stops the caller.
				ex.Log(ExceptionMode.Log, "Could not compress dummy text on startup");
			}
		}

		/// <summary>
		/// Releases the license on exit. A failure is logged, and Revit is still told that shutdown
		/// succeeded.
		/// </summary>
		public Result OnShutdown(UIControlledApplication application)
		{
			try
			{
				ApplicationData.License.Release();
			}
			catch (System.Exception ex)
			{
				ex.Log("Failed to finalize {0} application.", ApplicationData.ProductNameId);
			}

			return Result.Succeeded;
		}

		/// <summary>
		/// Runs on every Revit idle cycle. It first renews the license if needed, then stores the
		/// sender as the current UIApplication and lets the TaskManager process pending work. The
		/// legend update and both projected-points countdowns advance only while the active
		/// document has been initialized for the add-in, so a countdown stays paused while another
		/// document is active.
		/// </summary>
		private void Idling(object sender, IdlingEventArgs e)
		{
			if (ApplicationData.License.RenewalRequired) ApplicationData.License.Renew();
			// Updated on every idle, so code that reads UIApp outside an event gets the live
			// application.
			ElumToolsCalculationManager.UIApp = (UIApplication)sender;
			ElumToolsCalculationManager.TaskManager.Update();

			var uiApplication = ElumToolsCalculationManager.UIApp;
			var uiDoc = uiApplication.ActiveUIDocument;
			// With no open document, uiDoc and therefore doc are null.
			var doc = uiDoc?.Document;

			if (doc.ElumToolsInitialized())
			{
				var view = uiDoc.ActiveView;
				// Keeps the results legend placed for whatever view is active, on every idle.
				if (view is not null) ViewResults.UpdateLegendLocation(view);

				// Simple call to  AddCalcPoints to see if the user has finished drawing region for projected calc points.
				ProjectedPointsFormIdleHandler();
				// The form countdown is handled before the command countdown within one idle.
				ProjectedPointsCommandIdleHandler();
			}
		}

		/// <summary>
		/// Counts down one idle per call. For example, if a caller sets FormWaitingForRegion to 2,
		/// the next idle lowers it to 1, DocumentChanged records filled regions while it is 1, and
		/// the following idle brings it to 0, which appends those regions and reopens the form.
		/// Above zero, each call only decrements.
		/// </summary>
		private void ProjectedPointsFormIdleHandler()
		{
			if (FormWaitingForRegion > 0)
			{
				FormWaitingForRegion--;

				if (FormWaitingForRegion == 0)
				{
					// FormWaitingForRegion used to create one new region at a time. Change CachedCalcPointInstances
					// to contain new regions (if any) in addition to some or all of their current regions.
					foreach (var instance in CachedCalcPointInstances)
					{
						// For each cached instance this builds a region list of its existing
						// regions followed by one boundary per captured filled region, in that
						// order. The list is written back through WithGeometry and
						// WithSimpleDefinition into a new CalcPointsDefinition on the instance.
						// The cast throws if an instance's definition is not a
						// ProjectedDefinition.
						var newGeometry = instance.CalcPointsSimpleDefinition.Geometry.WithRegions(
							instance.CalcPointsSimpleDefinition.Geometry.Regions.Concat(
								NewestRegions.EmptyIfNullValrefen().Select(x => BoundaryElement.Create(new ElementInfo(x), false)).Select(y => y.Boundary)).
									ToImmutableArray());

						instance.CalcPointsDefinition = ((ProjectedDefinition)instance.CalcPointsDefinition).WithSimpleDefinition(
													instance.CalcPointsSimpleDefinition.WithGeometry(newGeometry));
					}
					// Cleared after use so the next countdown cannot pick up regions from this
					// one.
					NewestRegions = null;

					// Display the form with the new regions added. The user will need to click OK again for the points to be added.
					// Do not do ammendment mode at this point, because points are not done updating yet.
					AddEditCalcPoints.AddOrEdit(ElumToolsCalculationManager.UIApp, true, CachedCalcPointInstances, ElumToolsSettingsType.ProjectedPoints);
				}
			}
		}

		/// <summary>
		/// Same countdown as the form handler, but for the multi-region command. At zero, the
		/// captured filled regions are wrapped as ElementInfo, null results are dropped, and the
		/// rest become boundary elements that are projected at once through
		/// AddEditCalcPoints.Project.
		/// </summary>
		private void ProjectedPointsCommandIdleHandler()
		{
			if (CommandWaitingForRegion > 0)
			{
				CommandWaitingForRegion--;

				if (CommandWaitingForRegion == 0)
				{
					// ToList reads the region query captured in DocumentChanged right here, before
					// the field is cleared and the boundaries are built.
					var boundaries = NewestRegions.EmptyIfNullValrefen().Select(x => new ElementInfo(x)).WhereNotNullValrefen().ToList();
					NewestRegions = null;
					var boundaryElements = BoundaryElement.Create(boundaries, false).ToList();
					AddEditCalcPoints.Project(ElumToolsCalculationManager.UIApp, boundaryElements, null,
												false, ElumToolsSettingsType.ProjectedPoints, true);
				}
			}
		}

		/// <summary>
		/// Runs after each committed model change. While either countdown is exactly 1, every
		/// modified element that is a FilledRegion is captured into NewestRegions, replacing
		/// anything an earlier change captured. At any other count nothing is captured, and the
		/// ribbon is refreshed for every change.
		/// </summary>
		private void DocumentChanged(object sender, DocumentChangedEventArgs e)
		{
			var doc = e.GetDocument();

			if (FormWaitingForRegion == 1 || CommandWaitingForRegion == 1)
			{
				// We do not know for absolutely certain that a newly drawn FilledRegion was actually completed.
				// The user may have aborted. We do not have an event for failure/cancellation. Therefore, start
				// the calc points editor after a couple of idle events. Score content updating, for example.
				var ids = e.GetModifiedElementIds();
				// Select is deferred, so the FilledRegion casts run only when an idle handler
				// enumerates NewestRegions.
				NewestRegions = doc.GetElementsFromIds(ids).Select(x => x as FilledRegion).WhereNotNullValrefen();
			}

			// Refreshes the ribbon for the changed document, whether or not regions were captured.
			RefreshUI(doc);
		}

		/// <summary>
		/// A new document gets a ribbon refresh, which shows the Initialize button while the
		/// project is not yet initialized.
		/// </summary>
		private void DocumentCreated(object sender, DocumentCreatedEventArgs e)
		{
			RefreshUI(e.Document);
		}

		/// <summary>
		/// Family documents refresh the ribbon as if no document were open. For initialized
		/// projects it announces the open and validates the stored data. Out-of-date data has its
		/// calculation sets and names rewritten in one transaction. Invalid or Failed results throw
		/// into the catch below, which logs the error and skips the final RefreshUI for that
		/// document.
		/// </summary>
		private void DocumentOpened(object sender, DocumentOpenedEventArgs e)
		{
			try
			{
				// Make sure DocumentValidation Command update notification shows the status.
				if (e.Document is null || e.Document.IsFamilyDocument)
					RefreshUI(null);
				else
				{
					if (e.Document.ElumToolsInitialized())
					{
						// The document's name id from ElumToolsInfo identifies the project to
						// ModelChangeNotificationService.
						ModelChangeNotificationService.NotifyProjectOpened(e.Document.ElumToolsInfo().ElumToolsDocumentNameId);
						var validity = e.Document.ElumToolsValidateDocument();
						if (validity is RevitExtensions.ElumToolsDocumentValidation.Invalid or RevitExtensions.ElumToolsDocumentValidation.Failed)
							throw new Exception($"{ApplicationData.ProductNameId} could not initialize document.");
						else if (validity == RevitExtensions.ElumToolsDocumentValidation.OutOfDate)
						{
							var exMessage = "Could not update ElumTools calculation names.";
							// UpdateCalculationSets writes to ProjectInformation, which Revit
							// allows only inside an open transaction; both steps run in the same
							// wrapped transaction.
							RevitTransactionWrapper.InvokeTransaction(e.Document, () =>
							{
								UpdateCalculationSets(e.Document);

								// Name syncing logs its own Revit server and internal exceptions;
								// anything else reaches the wrapper with exMessage.
								SyncCalcPointAndRenderingNames(e.Document, exMessage);
							}, "Update ElumTools calculation names.", exMessage);
						}
					}

					// An uninitialized project still gets this refresh, which shows its Initialize
					// button.
					RefreshUI(e.Document);
				}
			}
			catch (System.Exception ex)
			{
				ex.Log("{0} failed to handle DocumentOpened event.", ApplicationData.ProductNameId);
			}
		}

		/// <summary>
		/// Clears ActiveCalculationId on every calculation set whose id is not among the task
		/// manager's active tasks. For example, sets pointing at "A" and "B" while only task "B"
		/// runs leave "A" cleared to an empty string and "B" unchanged. A missing list is replaced
		/// with an empty one, so the property is always written back.
		/// </summary>
		private void UpdateCalculationSets(Document document)
		{
			// This stays a lazy query and is re-run for each Contains check below.
			var activeCalculations = ElumToolsCalculationManager.TaskManager.GetActiveTasks().Select(x => x.CalculationId);
			var calculationSets = document.ProjectInformation.get_CalculationSets();
			if (calculationSets is null)
				calculationSets = new List<RoomGroup>();
			else
			{
				calculationSets.ForEach(x =>
				{
					if (!activeCalculations.Contains(x.ActiveCalculationId))
						x.ActiveCalculationId = string.Empty;
				});
			}
			// Written back even when nothing changed or the list was just created empty.
			document.ProjectInformation.set_CalculationSets(calculationSets);
		}

		/// <summary>
		/// The notification reads the document's ElumToolsInfo before the document's
		/// ElumToolsDocumentInfo entry is removed, so this order matters. The command cache is
		/// cleared on every close.
		/// </summary>
		private void DocumentClosing(object sender, DocumentClosingEventArgs e)
		{
			ModelChangeNotificationService.NotifyProjectClosed(e.Document.ElumToolsInfo().ElumToolsDocumentNameId);
			ElumToolsCommandCache.Clear();
			ElumToolsDocumentInfo.Remove(e.Document);
		}

		/// <summary>
		/// After a Save As, only the document's ElumToolsDocumentInfo entry is removed; nothing
		/// else is reset.
		/// </summary>
		private void DocumentSaveAs(object sender, DocumentSavedAsEventArgs e)
		{
			ElumToolsDocumentInfo.Remove(e.Document);
		}

		void DocumentSynchronizingWithCentral(object sender, DocumentSynchronizingWithCentralEventArgs e)
		{
			// Nothing here yet.
		}

		/// <summary>
		/// A view switch clears the command cache, restores the persistent calc points display for
		/// the newly active view, then refreshes the ribbon for that view.
		/// </summary>
		private void ViewActivated(object sender, ViewActivatedEventArgs e)
		{
			ElumToolsCommandCache.Clear();

			CalcPointsPersistentDisplayManager.RestoreResults(e.CurrentActiveView);

			RefreshUI(e.Document);
		}

		/// <summary>
		/// Panels and buttons are assigned during CreateLightingAnalysisUI. Each stays null until
		/// then, which is why most refresh methods check their control first.
		/// </summary>
		private static RibbonPanel MainPanel;
		private static RibbonPanel ProjectPanel;
		private static RibbonPanel LuminairesPanel;
		private static RibbonPanel MaterialsPanel;
		private static RibbonPanel CalcPointsPanel;
		private static RibbonPanel CalculatePanel;
		private static RibbonPanel ResultsPanel;
		private static RibbonPanel SoftwareUpdatesPanel;
		private static RibbonPanel LicensingPanel;
		private static RibbonPanel ModePanel;
		private static RibbonPanel MetricPanel;
		private static RibbonPanel DaylightingPanel;
		private static RibbonPanel UtilitiesPanel;
		/// <summary>
		/// All four license buttons are created once; RefreshLicensePanel only switches their
		/// visibility.
		/// </summary>
		private static PushButton ActivateLicenseButton;
		private static PushButton ActivateConnectedLicenseButton;
		private static PushButton DeactivateConnectedLicenseButton;
		private static PushButton LicenseStatusButton;
		/// <summary>
		/// Internal, unlike its neighbours, so other code in the assembly can reach the Initialize
		/// button.
		/// </summary>
		internal static PushButton InitializeProjectButton;
		/// <summary>
		/// The Views split button and its items, which RefreshCalculateViewsButton compares and
		/// resets.
		/// </summary>
		private static SplitButton ViewsSplitButton;
		private static PushButton CalculateActiveViewButton;
		private static PushButton CalculateMultipleViewsButton;
		private static PushButton CreateDaylightingViewsButton;
		/// <summary>
		/// Pulldowns whose face text and images follow the active view in RefreshModeButton,
		/// RefreshMetricButton and RefreshLightComponentButton.
		/// </summary>
		private static PulldownButton ModeButton;
		private static PulldownButton MetricButton;
		private static PulldownButton LightComponentButton;
		/// <summary>
		/// Both take their icon from the daylighting settings in RefreshDaylightingUI.
		/// </summary>
		private static PushButton DaylightingParametersButton;
		private static PushButton DaylightingModeButton;
		/// <summary>
		/// Radio-style items; RefreshViewResultsUI gives the check image to whichever matches the
		/// view's display mode.
		/// </summary>
		private static PushButton PointsRadioButton;
		private static PushButton SpatialMapsRadioButton;
		/// <summary>
		/// Shown checked when the view stores no light component of its own.
		/// </summary>
		private static PushButton AutomaticLightComponentButton;

		/// <summary>
		/// Builds the product's ribbon tab, whose panels appear left to right in the order created
		/// here. Each panel is stored in its static field before its builder runs.
		/// CreateUpdatePanel depends on this, because it sets visibility through
		/// SoftwareUpdatesPanel rather than its parameter.
		/// </summary>
		private void CreateLightingAnalysisUI(UIControlledApplication application)
		{
			string tabName = ApplicationData.ProductNameId;
			// The tab name is the product name id, and every panel below is added to it.
			application.CreateRibbonTab(tabName);

			LicensingPanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Licensing"));
			CreateLicensingPanel(LicensingPanel);

			SoftwareUpdatesPanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Update"));
			CreateUpdatePanel(SoftwareUpdatesPanel);

			MainPanel = application.CreateRibbonPanel(tabName, ApplicationData.ProductNameId);
			CreateMainPanel(MainPanel);

			ProjectPanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Project"));
			CreateProjectPanel(ProjectPanel);

			LuminairesPanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Luminaires"));
			CreateLuminairesPanel(LuminairesPanel);

			MaterialsPanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Materials"));
			CreateMaterialsPanel(MaterialsPanel);

			CalcPointsPanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Calculation Points"));
			CreateCalcPointsPanel(CalcPointsPanel);

			CalculatePanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Calculate"));
			CreateCalculatePanel(CalculatePanel);

			ResultsPanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Results"));
			CreateResultsPanel(ResultsPanel);

			MetricPanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Metric"));
			CreateMetricPanel(MetricPanel);

			ModePanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Mode"));
			CreateModePanel(ModePanel);

			DaylightingPanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Daylighting"));
			CreateDaylightingPanel(DaylightingPanel);

			UtilitiesPanel = application.CreateRibbonPanel(tabName, RevitRibbonUI.GetResource("Utilities"));
			CreateUtilitiesPanel(UtilitiesPanel);
		}
		/// <summary>
		/// Creates all four license buttons; RefreshLicensePanel later decides which of them show.
		/// The panel is set visible only when the license is not already active.
		/// </summary>
		private void CreateLicensingPanel(RibbonPanel panel)
		{
			ActivateLicenseButton = panel.CreatePushButton(typeof(ActivateLicenseCommand).Name, "Activate|License", "Activate License", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ActivateLicense));
			ActivateConnectedLicenseButton = panel.CreatePushButton(typeof(ConnectedLicenseActivateCommand).Name, "Activate|Multi-User License", "Start using your Multi-User License", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MultiUserLicense));
			DeactivateConnectedLicenseButton = panel.CreatePushButton(typeof(ConnectedLicenseDeactivateCommand).Name, "Deactivate|Multi-User License", "Stop using your Multi-User License", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MultiUserLicense));
			LicenseStatusButton = panel.CreatePushButton(typeof(LicenseStatusCommand).Name, "License|Status", "License Status", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ActivateLicense));

			panel.Visible = !ApplicationData.License.IsActive; // Do this here so the ribbon does not need to create the panel in advance and then hide it. That causes it to remain empty as of R21.
		}
		/// <summary>
		/// Adds at most one button: Update when the MajorUpdate flag is set, otherwise Patch for
		/// MinorPatch, otherwise none, and the panel is then hidden. For example, a value with both
		/// flags shows only Update.
		/// </summary>
		private void CreateUpdatePanel(RibbonPanel panel)
		{
			// Doing this at startup does not work, because actual version of license is not known yet.
			UpdateType updateType = ApplicationData.License.UpdateType;

			// If ShowUpdateNotification is disabled or there are no updates, hide the Updates panel.
			if (ApplicationData.Settings.ShowUpdateNotification)
			{
				if (updateType.HasFlag(UpdateType.MajorUpdate))
				{
					SoftwareUpdatesPanel.Visible = true;
					panel.CreatePushButton(typeof(UpdateAvailableCommand).Name, "Update|Available", "An update to ElumTools is available.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				}
				else if (updateType.HasFlag(UpdateType.MinorPatch))
				{
					SoftwareUpdatesPanel.Visible = true;
					panel.CreatePushButton(typeof(PatchAvailableCommand).Name, "Patch|Available", "A patch to ElumTools is available.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				}
				else
				{
					SoftwareUpdatesPanel.Visible = false;
				}
			}
			else
			{
				SoftwareUpdatesPanel.Visible = false;
			}
		}

		/// <summary>
		/// Builds the Settings button and the Help/Info pulldown, then the project items in the
		/// slide-out. Tooltips are built with LocalizeText, so the product name stays as it is
		/// while the words around it come from resources.
		/// </summary>
		private void CreateMainPanel(RibbonPanel panel)
		{
			PushButton pushButton;

			var settingsTooltip = LocalizeText(ApplicationData.ProductNameId, "Settings");
			pushButton = panel.CreatePushButton(typeof(ApplicationSettingsCommand).Name, "Settings", settingsTooltip, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ApplicationSettings));

			// The pulldown's name and text come from resources; its items appear in the order
			// added, with separators splitting them into groups.
			var helpPulldownButton = (PulldownButton)panel.AddItem(new PulldownButtonData(RevitRibbonUI.GetResource("Help Info"), RevitRibbonUI.GetResource("Help") + Environment.NewLine + RevitRibbonUI.GetResource("Info")));
			helpPulldownButton.Image = RevitRibbonUI.GetRibbonButtonImage("HelpInfoCommand_Small");
			helpPulldownButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("HelpInfoCommand_Large");
			helpPulldownButton.SetContextualHelp(ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.HelpDocumentation));

			var newsreelText = LocalizeText(ApplicationData.ProductNameId, "Newsreel");
			var newsreelTooltip = LocalizeText("View the", ApplicationData.ProductNameId, "Newsreel");
			pushButton = helpPulldownButton.CreatePushButton(typeof(NewsreelCommand).Name, newsreelText, newsreelTooltip, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ElumToolsNewsreel));

			helpPulldownButton.AddSeparator();

			var helpTooltip = LocalizeText("View the", ApplicationData.ProductNameId, "help and documentation");
			pushButton = helpPulldownButton.CreatePushButton(typeof(HelpCommand).Name, "Help & Documentation", helpTooltip, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.HelpDocumentation));

			var trainingTooltip = LocalizeText("View the", ApplicationData.ProductNameId, "training resources.");
			pushButton = helpPulldownButton.CreatePushButton(typeof(TrainingCommand).Name, "Training Resources", trainingTooltip, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

			var supportTooltip = LocalizeText("Go to the", ApplicationData.ProductNameId, "support website.");
			pushButton = helpPulldownButton.CreatePushButton(typeof(HelpSupportRequestCommand).Name,
				"Submit a Support Ticket", supportTooltip, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.HelpSupportRequest));

			var storeTooltip = LocalizeText("Go to the", ApplicationData.ProductNameId, "E-Store website.");
			pushButton = helpPulldownButton.CreatePushButton(typeof(HelpStoreLinkCommand).Name, "E-Store", storeTooltip,
				ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

			helpPulldownButton.AddSeparator();

			var licenseTooltip = LocalizeText("View", ApplicationData.ProductNameId, "license information.");
			pushButton = helpPulldownButton.CreatePushButton(typeof(LicenseManagerCommand).Name, "License Manager", licenseTooltip, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ActivateLicense));

			helpPulldownButton.AddSeparator();

			var aboutText = LocalizeText("About", ApplicationData.ProductNameId, ".");
			var aboutTooltip = LocalizeText("View", ApplicationData.ProductNameId, "version and other information.");
			pushButton = helpPulldownButton.CreatePushButton(typeof(AboutElumToolsCommand).Name, aboutText, aboutTooltip, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

			// Must come last, because every item added after AddSlideOut goes into the panel's
			// slide-out area.
			PopulateProjectInformationPullDown(panel);
		}

		/// <summary>
		/// Adds the slide-out and stacks three project commands in it, each with the Project
		/// Information help id.
		/// </summary>
		private void PopulateProjectInformationPullDown(RibbonPanel panel)
		{
			panel.AddSlideOut(); // This separates the previous buttons from the Help/Project Information buttons.

			var mainHelpText = LocalizeText(ApplicationData.ProductNameId, "Project Information");
			var mainHelpTooltip = LocalizeText("View", ApplicationData.ProductNameId, "project version history and other information.");

			var refreshText = "Reinitialize Project";
			var refreshTooltip = LocalizeText("Reinitialize the project for use with", ApplicationData.ProductNameId, ".");

			var sanitizeText = LocalizeText("Remove", ApplicationData.ProductNameId, "from Project");
			var sanitizeTooltip = LocalizeText("Completely remove", ApplicationData.ProductNameId);

			panel.AddStackedItems(
				RevitRibbonUI.CreatePushButtonData(typeof(ElumToolsProjectInformationCommand).Name, mainHelpText, mainHelpTooltip,
						ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ProjectInformation)),
				RevitRibbonUI.CreatePushButtonData(typeof(ElumToolsReinitializeProjectCommand).Name, refreshText,
					refreshTooltip, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ProjectInformation)),
				RevitRibbonUI.CreatePushButtonData(typeof(ElumToolsSanitizeProjectCommand).Name, sanitizeText,
					sanitizeTooltip, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ProjectInformation)));
		}

		/// <summary>
		/// The Project panel holds only this button; RefreshInitializeProjectButton decides panel
		/// visibility from that item count.
		/// </summary>
		private void CreateProjectPanel(RibbonPanel panel)
		{
			var initializeProjectText = LocalizeText("Initialize the project for use with", ApplicationData.ProductNameId);
			InitializeProjectButton = RevitRibbonUI.CreatePushButton(panel, typeof(ElumToolsInitializeProjectCommand).Name, "Initialize|Project", initializeProjectText, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.InitializeProject));
		}

		/// <summary>
		/// Two large luminaire buttons, then a slide-out with three stacked commands for folders
		/// and resetting Instabase.
		/// </summary>
		private void CreateLuminairesPanel(RibbonPanel panel)
		{
			PushButton pushButton;

			var luminaireManagerButton = panel.CreatePushButton(typeof(LuminaireManagerCommand).Name, "Luminaire|Manager", "Edit luminaire family types And instances.  Validate luminaire light source And photometry.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.LuminaireManager));

			pushButton = panel.CreatePushButton(typeof(LuminaireInstabaseCommand).Name, "Photometric|Instabase", "Find photometric files from our extensive database of manufacturer data.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Instabase));

			panel.AddSlideOut();

			// The first label is built with string.Format around the product name rather than
			// through LocalizeText.
			panel.AddStackedItems(
				RevitRibbonUI.CreatePushButtonData(typeof(LuminaireOpenLuminaireFamiliesFolderCommand).Name,
					string.Format("{0} Luminaire Families", ApplicationData.ProductNameId),
					"Open the folder containing the ElumTools luminaire families.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ElumToolsLuminaireFamilies)),
				RevitRibbonUI.CreatePushButtonData(typeof(LuminaireOpenDownloadedFromInstabaseFolderCommand).Name,
					"Downloaded|from Instabase",
					"Open the folder containing the photometric files downloaded from the Instabase.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Instabase)),
				RevitRibbonUI.CreatePushButtonData(typeof(LuminaireInstabaseResetCommand).Name, "Reset|Instabase",
					"Open the Instabase in its default state.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Instabase)));
		}
		/// <summary>
		/// One Material Mapping button, whose tooltip is assembled by LocalizeText.
		/// </summary>
		private void CreateMaterialsPanel(RibbonPanel panel)
		{
			PushButton pushButton;

			var mtlMappingText = LocalizeText("Map Revit materials to", ApplicationData.ProductNameId, "materials (surface reflectance, transmittance, color, etc).");
			pushButton = panel.CreatePushButton(typeof(MaterialMapCommand).Name, "Material|Mapping", mtlMappingText, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MaterialMapping));
		}
		/// <summary>
		/// Builds two split buttons. With IsSynchronizedWithCurrentItem false, each keeps its first
		/// item (Add Points, Edit Points) on top instead of the last command used.
		/// </summary>
		public void CreateCalcPointsPanel(RibbonPanel panel)
		{
			PushButton pushButton;

			var splitButton = (SplitButton)panel.AddItem(new SplitButtonData("Add Points", "Add" + Environment.NewLine + "Points"));
			splitButton.IsSynchronizedWithCurrentItem = false;
			splitButton.Image = RevitRibbonUI.GetRibbonButtonImage("AddCalcPointsCommand_Small");
			splitButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("AddCalcPointsCommand_Large");
			splitButton.SetContextualHelp(ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.UIRegion));

			// Each CreatePushButton call ties an item to a command by the command's type name;
			// separators group the items by kind of target.
			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsBoundaryCommand).Name, "Add|Points", "Add calculation points to a Room, Space, Area, or Region workplane.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.UIRegion));
			splitButton.AddSeparator();

			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsBoundariesCommand).Name, "Multiple", "Add calculation points to multiple Rooms, Spaces, Areas and/or Regions. ", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AddCalcPointsRegions));

			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsRoomCommand).Name, "Room", "Add calculation points to a Room workplane.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AddCalcPointsRegions));
			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsSpaceCommand).Name, "Space", "Add calculation points to a Space workplane.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AddCalcPointsRegions));
			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsAreaCommand).Name, "Area", "Add calculation points to an Area workplane.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AddCalcPointsFilledRegions));
			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsRegionCommand).Name, "Region", "Add calculation points to a Region workplane.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AddCalcPointsMasking));
			splitButton.AddSeparator();

			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsFaceCommand).Name, "Planar Face", "Add calculation points to a planar face.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AddFace));
			splitButton.AddSeparator();

			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsLinesCommand).Name, "Lines", "Add calculation points to one or more line-based elements.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AddLine));
			splitButton.AddSeparator();

			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsProjectedCommand).Name, "Projected", "Project points onto model elements.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AddProjectedPoint));
			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsTopographyCommand).Name, "Topography", "Add calculation points to one or more topographic surfaces.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AddTneTopography));
			pushButton = splitButton.CreatePushButton(typeof(AddCalcPointsStairsCommand).Name, "Stairs", "Add calculation points to stairs.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AddStairs));

			splitButton = (SplitButton)panel.AddItem(new SplitButtonData("Edit Points", "Edit" + Environment.NewLine + "Points"));
			splitButton.IsSynchronizedWithCurrentItem = false;
			splitButton.Image = RevitRibbonUI.GetRibbonButtonImage("EditCalcPointsCommand_Small");
			splitButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("EditCalcPointsCommand_Large");
			splitButton.SetContextualHelp(ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.EditCalcPoints));

			pushButton = splitButton.CreatePushButton(typeof(EditCalcPointsCommand).Name, "Edit|Points", "Edit a calculation points instance or calculation points associated with a Room, Space, Area, Region, or Face.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.EditCalcPoints));
			pushButton = splitButton.CreatePushButton(typeof(EditCalcPointsMultipleCommand).Name, "Multiple", "Edit multiple calculation points instances or calculation points associated with multiple Rooms, Spaces, Areas, Regions, or Faces.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.EditCalcPoints));
		}
		/// <summary>
		/// The Calculate split button stays on its first item. The Views split button instead
		/// follows the last-used item, which is why RefreshCalculateViewsButton exists.
		/// </summary>
		public void CreateCalculatePanel(RibbonPanel panel)
		{
			PushButton pushButton;

			var splitButton = (SplitButton)panel.AddItem(new SplitButtonData("Calculate", "Calculate"));
			splitButton.IsSynchronizedWithCurrentItem = false;
			splitButton.Image = RevitRibbonUI.GetRibbonButtonImage("CalculateBoundaryCommand_Small");
			splitButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("CalculateBoundaryCommand_Large");
			splitButton.SetContextualHelp(ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Calculate));

			pushButton = splitButton.CreatePushButton(typeof(CalculateBoundaryCommand).Name, "Calculate", "Perform lighting calculations on a single Room, Space, Area, or Region.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Calculate));
			splitButton.AddSeparator();

			pushButton = splitButton.CreatePushButton(typeof(CalculateBoundariesCommand).Name, "Multiple", "Perform lighting calculations on multiple Rooms, Spaces, Areas and/or Regions. ", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.CalculateBoundaries));

			pushButton = splitButton.CreatePushButton(typeof(CalculateRoomCommand).Name, "Room", "Perform lighting calculations on a single room.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Calculate));
			pushButton = splitButton.CreatePushButton(typeof(CalculateSpaceCommand).Name, "Space", "Perform lighting calculations on a single space.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Calculate));
			pushButton = splitButton.CreatePushButton(typeof(CalculateAreaCommand).Name, "Area", "Perform lighting calculations on a single area", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.AreaCalculate));
			pushButton = splitButton.CreatePushButton(typeof(CalculateFilledRegionCommand).Name, "Region", "Perform lighting calculations on a single filled/masking region.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.FilledRegionCalculate));
			splitButton.AddSeparator();

			pushButton = splitButton.CreatePushButton(typeof(CalculateSelectedElementsCommand).Name, "Selected Elements", "Perform lighting calculations on the selected elements.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.CalculateSelectedElements));

			ViewsSplitButton = (SplitButton)panel.AddItem(new SplitButtonData("Views", "Views"));
			// True, so the front of the button shows the last view command used;
			// RefreshCalculateViewsButton puts Active View back if Create Daylighting Views became
			// current.
			ViewsSplitButton.IsSynchronizedWithCurrentItem = true;
			CalculateActiveViewButton = ViewsSplitButton.CreatePushButton(typeof(CalculateActiveViewCommand).Name,
				"Active|View", "Perform lighting calculations on the active view.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ActiveView));
			CalculateMultipleViewsButton = ViewsSplitButton.CreatePushButton(typeof(CalculateMultipleViewsCommand).Name,
				"Multiple|Views", "Perform lighting calculations on multiple views.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MultipleViews));
			ViewsSplitButton.AddSeparator();
			CreateDaylightingViewsButton = ViewsSplitButton.CreatePushButton(typeof(CreateDaylightingViewsCommand).Name,
				"Create|Daylighting Views", "Create default views for daylight calculations", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.CreateDaylightingViews));

			// The Layout Assistant and Calculation Sets buttons sit on the panel itself, outside
			// the split buttons.
			pushButton = panel.CreatePushButton(typeof(LayoutAssistantCommand).Name,
				"Layout|Assistant", "Layout luminaires in a Room, Space, Area, or Region.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.LayoutAssistant));
			panel.CreatePushButton(typeof(BatchCalculationsCommand).Name,
				"Calculation|Sets", "Export sets of elements for calculation.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.CalculateSelectedElements));
		}
		/// <summary>
		/// Results commands, including the Points and Spatial Maps items kept in static fields,
		/// whose check marks RefreshViewResultsUI sets.
		/// </summary>
		public void CreateResultsPanel(RibbonPanel panel)
		{
			PushButton pushButton;

			var splitButton = (SplitButton)panel.AddItem(new SplitButtonData("View/Update Results", "View/Update" + Environment.NewLine + "Results"));
			splitButton.IsSynchronizedWithCurrentItem = false;
			splitButton.Image = RevitRibbonUI.GetRibbonButtonImage("ViewCalculationResultsCommand_Small");
			splitButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("ViewCalculationResultsCommand_Large");
			splitButton.SetContextualHelp(ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ViewCalculationResults));

			pushButton = splitButton.CreatePushButton(typeof(ViewCalculationResultsCommand).Name,
				"View/Hide|Results", "Show calculation results in the active view.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ViewCalculationResults));
			pushButton = splitButton.CreatePushButton(typeof(ToggleResultsSelectCommand).Name,
				"Select...", "Show calculation results in the active view.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ViewCalculationResultsSelect));
			pushButton = splitButton.CreatePushButton(typeof(ViewCalculationResultsDefaultCommand).Name,
				"Show All", "Shows all calculation results applicable to active view.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ViewCalculationResultsDefault));
			splitButton.AddSeparator();
			// The help id is shared with View/Hide Results, and both mode items start with no
			// image until a refresh marks one.
			PointsRadioButton = splitButton.CreatePushButton(typeof(PointsModeCommand).Name, "Points",
				"Set the active view to calculation points mode.",
				ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ViewCalculationResults));

			SpatialMapsRadioButton = splitButton.CreatePushButton(typeof(SpatialMapModeCommand).Name, "Spatial Maps",
				 "Set the active view to spatial maps mode.",
				 ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ViewCalculationResults));


			// "View Rendering" split button, to help access and delete saved renderings.
			splitButton = (SplitButton)panel.AddItem(new SplitButtonData("View Rendering", "View" + Environment.NewLine + "Rendering"));
			splitButton.IsSynchronizedWithCurrentItem = false;
			splitButton.Image = RevitRibbonUI.GetRibbonButtonImage("DefaultCommand_Small");
			splitButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("DefaultCommand_Large");
			splitButton.SetContextualHelp(ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ViewRendering));

			pushButton = splitButton.CreatePushButton(typeof(ViewRenderingCommand).Name,
				"View|Rendering", "View a previously calculated rendering.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ViewRendering));
			pushButton = splitButton.CreatePushButton(typeof(RenderingManagerCommand).Name,
				"Rendering|Manager", "View and/or delete previously calculated renderings.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.RenderingManager));


			pushButton = panel.CreatePushButton(typeof(CreateScheduleCommand).Name,
				"Create|Schedule", "Schedule Lighting Calculation Results.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.CreateSchedule));
		}

		/// <summary>
		/// Builds the Mode and Component pulldowns, then refreshes both with no view to give their
		/// no-document state. These refreshes must come after ModeButton and LightComponentButton
		/// are assigned, otherwise their null checks skip them.
		/// </summary>
		private void CreateModePanel(RibbonPanel panel)
		{
			PushButton pushButton;

			ModeButton = (PulldownButton)panel.AddItem(new PulldownButtonData("Calculation|Mode", "Mode"));
			ModeButton.SetContextualHelp(ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.CalculationMode));

			pushButton = ModeButton.CreatePushButton(typeof(GeneralUseModeCommand).Name, "General|Use", "Perform lighting calculations and view results in general use mode.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.CalculationMode));
			pushButton = ModeButton.CreatePushButton(typeof(EmergencyModeCommand).Name, "Emergency", "Perform lighting calculations and view results in emergency mode.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.EmergencyMode));
			// Kept so RefreshDaylightingUI can swap its icon when daylighting options change.
			DaylightingModeButton = ModeButton.CreatePushButton(typeof(DaylightingModeCommand).Name, "Daylighting", "Perform lighting calculations And view results in daylighting mode.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.DaylightingMode));
			pushButton = ModeButton.CreatePushButton(typeof(HorticultureModeCommand).Name, "Horticulture", "Perform lighting calculations and view results in horticulture mode.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.CalculationMode));

			LightComponentButton = (PulldownButton)panel.AddItem(new PulldownButtonData("Light|Component", "Component"));
			LightComponentButton.SetContextualHelp(ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Component));

			pushButton = LightComponentButton.CreatePushButton(typeof(GlobalIlluminationCommand).Name, "Global Illumination", "Perform lighting calculations and view results considering both direct and interreflected light (slower, more accurate).", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Component));
			pushButton = LightComponentButton.CreatePushButton(typeof(DirectOnlyCommand).Name, "Direct Only", "Perform lighting calculations and view results considering only direct light (faster, less accurate).", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Component));
			// Kept so RefreshLightComponentButton can check or uncheck Automatic.
			AutomaticLightComponentButton = LightComponentButton.CreatePushButton(typeof(ResetLightComponentCommand).Name, "Automatic", "Set light component automatically, based on Mode of Active View.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Component));

			RefreshModeButton(null);
			RefreshLightComponentButton(null);
		}
		/// <summary>
		/// All eight metric commands share one help id. The two cylindrical labels come from the
		/// Metric enum's resource strings rather than literal text, and RefreshMetricButton(null)
		/// sets the pulldown face from the default metric.
		/// </summary>
		private void CreateMetricPanel(RibbonPanel panel)
		{
			MetricButton = (PulldownButton)panel.AddItem(new PulldownButtonData("Calculate|Metric", "Metric"));
			var helpId = ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.Metrics);
			MetricButton.SetContextualHelp(helpId);

			var button = MetricButton.CreatePushButton(typeof(ChangeMetricIlluminanceCommand).Name, "Illuminance", "View Illuminance results in the active view.", helpId);
			button = MetricButton.CreatePushButton(typeof(ChangeMetricExitanceCommand).Name, "Exitance", "View Exitance results in the active view.", helpId);
			button = MetricButton.CreatePushButton(typeof(ChangeMetricLuminanceDiffuseCommand).Name, "Luminance|(Diffuse)", "View Luminance (Diffuse) results In the active view.", helpId);
			button = MetricButton.CreatePushButton(typeof(ChangeMetricUnifiedGlareRatingCommand).Name, "Unified|Glare Rating", "View Unified Glare Rating results In the active view.", helpId);
			button = MetricButton.CreatePushButton(typeof(ChangeMetricDaylightFactorCommand).Name, "Daylight|Factor", "View Daylight Factor results In the active view.", helpId);
			button = MetricButton.CreatePushButton(typeof(ChangeMetricPhotosyntheticPhotonFluxDensityCommand).Name, "Photosynthetic Photon Flux Density", "View Photosynthetic Photon Flux Density results In the active view.", helpId);
			button = MetricButton.CreatePushButton(typeof(ChangeMetricCylindricalIlluminanceCommand).Name, Metric.CylindricalIlluminance.ToResourceString(), "View " + Metric.CylindricalIlluminance.ToResourceString() + " results In the active view.", helpId);
			button = MetricButton.CreatePushButton(typeof(ChangeMetricCylindricalIlluminanceToIlluminanceCommand).Name, Metric.CylindricalIlluminanceToIlluminance.ToResourceString(), "View " + Metric.CylindricalIlluminanceToIlluminance.ToResourceString() + " results In the active view.", helpId);

			RefreshMetricButton(null);
		}

		/// <summary>
		/// Visibility of this panel is set later by RefreshDaylightingUI, and only daylighting mode
		/// shows it.
		/// </summary>
		private void CreateDaylightingPanel(RibbonPanel panel)
		{
			DaylightingParametersButton = panel.CreatePushButton(typeof(DaylightingParametersCommand).Name, "Daylight|Parameters", "Edit Date, time, location, sky condition, etc.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.DaylightingParameters));
		}

		/// <summary>
		/// Three utility commands inside one resource-named pulldown.
		/// </summary>
		private void CreateUtilitiesPanel(RibbonPanel panel)
		{
			PushButton pushButton;

			var utilitiesButton = (PulldownButton)panel.AddItem(new PulldownButtonData(RevitRibbonUI.GetResource("Utilities"), RevitRibbonUI.GetResource("Utilities")));
			utilitiesButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("UtilitiesCommand_Large");
			utilitiesButton.Image = RevitRibbonUI.GetRibbonButtonImage("UtilitiesCommand_Small");
			pushButton = utilitiesButton.CreatePushButton(typeof(ToggleLightSourceVisibilityCommand).Name,
				"Toggle Light Source Visiblity", "Show/Hide light sources In the active view.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ToggleLightSourceVisibility));
			pushButton = utilitiesButton.CreatePushButton(typeof(ToggleCalcPointsFamilyVisibilityCommand).Name,
				"Toggle Calc Points Family Visibility", "Show/Hide calc points family instances In the active view.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.ToggleCalcPointsFamilyVisibility));

			pushButton = utilitiesButton.CreatePushButton(typeof(PrintResultCommand).Name, "PDF export", "Alternative PDF exporter for Revit. Recommended when the default exporter causes visual artifacts in calculation point results.", ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.PDFPrint));

		}
		/// <summary>
		/// Test commands get their own tab, named with the product name in brackets, holding a
		/// single panel.
		/// </summary>
		private void CreateTestUI(UIControlledApplication application)
		{
			var testTabName = string.Format("[{0} Test]", ApplicationData.ProductNameId);
			application.CreateRibbonTab(testTabName);
			RibbonPanel testPanel = application.CreateRibbonPanel(testTabName, ApplicationData.ProductNameId + " Test Commands");
			CreateTestPanel(testPanel);
		}

		/// <summary>
		/// Diagnostic commands without tooltips, grouped by separators; all use the main help id.
		/// </summary>
		private void CreateTestPanel(RibbonPanel panel)
		{
			if (panel is not null) //this is also to mainly clear the "possibly null" warnings, etc
			{
				panel.CreatePushButton(typeof(HelloWorldCommand).Name, "Hello|World", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(ThrowErrorCommand).Name, "Throw|Error", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

				panel.CreatePushButton(typeof(LicenseStatusCommand).Name, "License|Status", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(ToggleProfilerCommand).Name, "Toggle|Profiler", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

				panel.AddSeparator();

				panel.CreatePushButton(typeof(InitializeCalcPointsFamiliesCommand).Name, "Initialize Families|Calc Points", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

				panel.AddSeparator();

				panel.CreatePushButton(typeof(ElementViewerCommand).Name, "Element|Viewer", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(ElementParametersCommand).Name, "Element|Parameters", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(FaceInfoCommand).Name, "Face|Info", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

				panel.AddSeparator();
				panel.CreatePushButton(typeof(LuminaireParserCommand).Name, "Luminaire|Parser", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(LuminaireInfoCommand).Name, "Luminaire|Info", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(LightSourceInfoCommand).Name, "Family|Source Info", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(PortalViewerCommand).Name, "Portal|Viewer", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

				panel.AddSeparator();

				panel.CreatePushButton(typeof(RoomViewerCommand).Name, "Room|Viewer", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(RoomAssociationCommand).Name, "Room|Association", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

				panel.AddSeparator();

				panel.CreatePushButton(typeof(SelectViewsTestCommand).Name, "Select|Views", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(ViewViewerCommand).Name, "3D View|Viewer", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(CustomExporterTestCommand).Name, "Custom|Exporter", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

				panel.AddSeparator();
				panel.CreatePushButton(typeof(ViewCalculationDependenciesCommand).Name, "View Calc|Dependencies", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(CalculationStatusCommand).Name, "Monitor|Calc Status", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

				panel.AddSeparator();


				panel.CreatePushButton(typeof(PostCommand).Name, "Post Command", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
				panel.CreatePushButton(typeof(ProjectCalcPointDefinitionCommand).Name, "Project|Existing Points", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));

				panel.AddSeparator();

				panel.CreatePushButton(typeof(TM32Command).Name, "Associate|TM-32 Parameters", null, ElumToolsHelpIdManager.GetCultureSpecificHelpId(ElumToolsHelpId.MainHelp));
			}
		}


		/// <summary>
		/// Public entry points for the ribbon refresh; both go through RefreshUIInternal, and this
		/// overload passes no UIDocument.
		/// </summary>
		public static void RefreshUI(Document doc)
		{
			RefreshUIInternal(doc, null);
		}

		public static void RefreshUI(Document doc, UIDocument uiDoc)
		{
			RefreshUIInternal(doc, uiDoc);
		}

		/// <summary>
		/// Refreshes every view-dependent control. For an initialized document it picks the active
		/// graphical view, first through uiDoc and then from the document itself, and updates the
		/// results, mode, component, metric, daylighting and views controls for it. Otherwise the
		/// same controls are reset as if no view were open. Exceptions are logged, and the finally
		/// block always switches localization back on.
		/// </summary>
		private static void RefreshUIInternal(Document doc, UIDocument uiDoc)
		{
			try
			{
				EnumResourceConverterModule.LocalizeResources = false;

				// Runs for every call, including a null document, which hides the Project panel.
				RefreshInitializeProjectButton(doc);

				if (doc is not null &&  (doc.ElumToolsInitialized()))
				{
					var view = doc.ActiveGraphicalViewDocOrUIDoc(uiDoc);

					if (view == null)
						view = doc is not null ? doc.ActiveGraphicalView() : null;

					RefreshViewResultsUI(view);
					RefreshModeButton(view);
					RefreshLightComponentButton(view);
					RefreshMetricButton(view);
					// The project's settings decide which daylighting icons are shown.
					RefreshDaylightingUI(view, doc.ProjectInformation().ProjectSettings());
					RefreshCalculateViewsButton();
				}
				else
				{
					// A null view gives each refresh method its defaults: Default mode, Composite
					// component and default metric.
					RefreshModeButton(null);
					RefreshLightComponentButton(null);
					RefreshMetricButton(null);
					RefreshDaylightingUI(null, null);
					RefreshCalculateViewsButton();
				}
			}
			catch (System.Exception ex)
			{
				ex.Log(ExceptionMode.Log, "Could not refresh ribbon UI.");
			}
			finally
			{
				EnumResourceConverterModule.LocalizeResources = true;
			}
		}
		/// <summary>
		/// A null document hides the Project panel and its button. Otherwise the button shows only
		/// for uninitialized projects, and the panel follows the same rule only while it holds at
		/// most one item; with more items it keeps its current visibility. This method has no null
		/// guard, so ProjectPanel and InitializeProjectButton must already exist.
		/// </summary>
		private static void RefreshInitializeProjectButton(Document doc)
		{
			if (doc is null)
			{
				ProjectPanel.Visible = false;
				InitializeProjectButton.Visible = false;
			}
			else
			{
				if (ProjectPanel.GetItems().Count <= 1)
					ProjectPanel.Visible = !doc.ElumToolsInitialized();
				InitializeProjectButton.Visible = !doc.ElumToolsInitialized();
			}
		}
		/// <summary>
		/// Hides all four buttons, then shows those that fit the license. Multi-user: Activate when
		/// neither active nor checked out, Deactivate when active and not checked out, neither when
		/// checked out. Single-user: Activate only when not assumed active. LicenseStatusButton
		/// stays hidden in every branch, and the panel shows only if some item is visible.
		/// </summary>
		private static void RefreshLicensePanel(License license)
		{
			if (LicensingPanel == null) return;

			ActivateLicenseButton.Visible = false;
			ActivateConnectedLicenseButton.Visible = false;
			DeactivateConnectedLicenseButton.Visible = false;
			LicenseStatusButton.Visible = false;

			if (license.IsMultiUser)
			{
				ActivateConnectedLicenseButton.Visible = !license.IsActive && !license.IsCheckedOut;
				DeactivateConnectedLicenseButton.Visible = license.IsActive && !license.IsCheckedOut;
			}
			else
			{
				ActivateLicenseButton.Visible = !license.IsAssumedActive;
			}

			// For example, an active multi-user license that is not checked out leaves only
			// Deactivate visible, so the panel stays shown.
			LicensingPanel.Visible = LicensingPanel.GetItems().Any(x => x.Visible);
		}

		/// <summary>
		/// Marks the item that matches the view's display mode by giving it the check image and
		/// plain text. The other item loses its images and gets its label padded with leading
		/// spaces in place of the mark. A null view leaves both unchanged.
		/// </summary>
		private static void RefreshViewResultsUI(View view)
		{
			if (view is null) return;

			var viewWrapper = ViewWrapper.Create(view);

			if (!viewWrapper.SpatialMapMode)
			{
				PointsRadioButton.Image = RevitRibbonUI.GetRibbonButtonImage("Checkmark_Large");
				PointsRadioButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("Checkmark_Small");
				PointsRadioButton.ItemText = "Points";
			}
			else
			{
				PointsRadioButton.Image = null;
				PointsRadioButton.LargeImage = null;
				PointsRadioButton.ItemText = "     Points";
			}

			if (viewWrapper.SpatialMapMode)
			{
				SpatialMapsRadioButton.Image = RevitRibbonUI.GetRibbonButtonImage("Checkmark_Large");
				SpatialMapsRadioButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("Checkmark_Small");
				SpatialMapsRadioButton.ItemText = "Spatial Maps";
			}
			else
			{
				SpatialMapsRadioButton.Image = null;
				SpatialMapsRadioButton.LargeImage = null;
				SpatialMapsRadioButton.ItemText = "     Spatial Maps";
			}
		}

		/// <summary>
		/// Sets the Mode pulldown's face from the view's calculation mode; a null view uses
		/// default(CalculationMode). The text is the resource for the enum name. Daylighting uses
		/// the DaylightingDisabled images, and an unlisted mode falls back to the general-use
		/// images with the unlocalized Default name.
		/// </summary>
		private static void RefreshModeButton(View view)
		{
			if (ModeButton == null) return;

			CalculationMode calculationMode = view != null ? view.GetCalculationMode() : default;
			ModeButton.ItemText = RevitRibbonUI.GetResource(calculationMode.ToString());

			switch (calculationMode)
			{
				case CalculationMode.Default:
					ModeButton.Image = RevitRibbonUI.GetRibbonButtonImage("GeneralUseModeCommand_Small");
					ModeButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("GeneralUseModeCommand_Large");
					break;

				case CalculationMode.Emergency:
					ModeButton.Image = RevitRibbonUI.GetRibbonButtonImage("EmergencyModeCommand_Small");
					ModeButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("EmergencyModeCommand_Large");
					break;

				case CalculationMode.Daylighting:
					ModeButton.Image = RevitRibbonUI.GetRibbonButtonImage("DaylightingDisabled_Small");
					ModeButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("DaylightingDisabled_Large");
					break;

				case CalculationMode.Horticulture:
					ModeButton.Image = RevitRibbonUI.GetRibbonButtonImage("HorticultureModeCommand_Small");
					ModeButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("HorticultureModeCommand_Large");
					break;

				default:
					ModeButton.ItemText = CalculationMode.Default.ToString();
					ModeButton.Image = RevitRibbonUI.GetRibbonButtonImage("GeneralUseModeCommand_Small");
					ModeButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("GeneralUseModeCommand_Large");
					break;
			}
		}

		/// <summary>
		/// The Component pulldown shows only in Default and Emergency modes. A null view counts as
		/// Default with Composite, so it is shown as Global Illumination. Direct shows Direct Only;
		/// Composite and any other value show Global Illumination.
		/// </summary>
		private static void RefreshLightComponentButton(View view)
		{
			if (LightComponentButton == null) return;

			HR_DisplayComponent component = view != null ? view.GetLightComponent() : HR_DisplayComponent.Composite;
			CalculationMode mode = view != null ?
								view.GetCalculationMode() : CalculationMode.Default;

			switch (mode)
			{
				case CalculationMode.Default:
				case CalculationMode.Emergency:
					LightComponentButton.Visible = true;
					break;

				default:
					LightComponentButton.Visible = false;
					break;
			}

			switch (component)
			{
				case HR_DisplayComponent.Direct:
					LightComponentButton.ItemText = RevitRibbonUI.GetResource("Direct Only");
					LightComponentButton.Image = RevitRibbonUI.GetRibbonButtonImage("DirectOnlyCommand_Small");
					LightComponentButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("DirectOnlyCommand_Large");
					break;

				case HR_DisplayComponent.Composite:
				default:
					LightComponentButton.ItemText = RevitRibbonUI.WrapButtonText(RevitRibbonUI.GetResource("Global|Illumination"));
					LightComponentButton.Image = RevitRibbonUI.GetRibbonButtonImage("GlobalIlluminationCommand_Small");
					LightComponentButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("GlobalIlluminationCommand_Large");
					break;
			}

			// Doesn't matter if 3D view or 2D view, but this did not really work for a 3D
			// View with Calc Points because a new 2D view created one the fly caused a flicker
			// where "Automatic" appeared to not be checked until the refresh happens again.
			var value = view?.SharedParameter(SharedParameter.LightComponent, false)?.AsString();
			// An empty LightComponent parameter means the view has no explicit component, so
			// Automatic gets the check; any stored value removes the check and pads the label.
			if (value.IsNullOrEmpty())
			{
				AutomaticLightComponentButton.Image = RevitRibbonUI.GetRibbonButtonImage("Checkmark_Large");
				AutomaticLightComponentButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("Checkmark_Small");
				AutomaticLightComponentButton.ItemText = RevitRibbonUI.GetResource("Automatic");
			}
			else
			{
				AutomaticLightComponentButton.Image = null;
				AutomaticLightComponentButton.LargeImage = null;
				AutomaticLightComponentButton.ItemText = "     Automatic";
			}
		}

		private static void RefreshMetricButton(View view)
		{
			if (MetricButton == null) return; // Problem is from DaylightingUI.Idling. if there aree no analyzed views, there is no metric theme element to find.

			// A null view uses default(Metric); any value not listed below, like the default case,
			// shows Illuminance.
			Metric metric = view != null ? view.GetCalcPointsMetric() : default;
			switch (metric)
			{
				case Metric.Illuminance:
					MetricButton.ItemText = RevitRibbonUI.GetResource("Illuminance");
					MetricButton.Image = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricIlluminanceCommand_Small");
					MetricButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricIlluminanceCommand_Large");
					break;

				case Metric.Exitance:
					MetricButton.ItemText = RevitRibbonUI.GetResource("Exitance");
					MetricButton.Image = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricExitanceCommand_Small");
					MetricButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricExitanceCommand_Large");
					break;
				case Metric.LuminanceDiffuse:
					MetricButton.ItemText = RevitRibbonUI.WrapButtonText(RevitRibbonUI.GetResource("Luminance|(Diffuse)"));
					MetricButton.Image = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricLuminanceDiffuseCommand_Small");
					MetricButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricLuminanceDiffuseCommand_Large");
					break;
				case Metric.UnifiedGlareRating:
					MetricButton.ItemText = RevitRibbonUI.WrapButtonText(RevitRibbonUI.GetResource("Unified|Glare Rating"));
					MetricButton.Image = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricUnifiedGlareRatingCommand_Small");
					MetricButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricUnifiedGlareRatingCommand_Large");
					break;
				case Metric.DaylightFactor:
					MetricButton.ItemText = RevitRibbonUI.WrapButtonText(RevitRibbonUI.GetResource("Daylight|Factor"));
					MetricButton.Image = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricDaylightFactorCommand_Small");
					MetricButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricDaylightFactorCommand_Large");
					break;
				case Metric.PhotosyntheticPhotonFluxDensity:
					MetricButton.ItemText = RevitRibbonUI.WrapButtonText(RevitRibbonUI.GetResource("Photosynthetic|Photon Flux Density"));
					MetricButton.Image = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricPhotosyntheticPhotonFluxDensityCommand_Small");
					MetricButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricPhotosyntheticPhotonFluxDensityCommand_Large");
					break;
				case Metric.CylindricalIlluminance:
					MetricButton.ItemText = RevitRibbonUI.WrapButtonText(Metric.CylindricalIlluminance.ToResourceString());
					MetricButton.Image = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricCylindricalIlluminanceCommand_Small");
					MetricButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricCylindricalIlluminanceCommand_Large");
					break;
				case Metric.CylindricalIlluminanceToIlluminance:
					MetricButton.ItemText = RevitRibbonUI.WrapButtonText(Metric.CylindricalIlluminanceToIlluminance.ToResourceString());
					MetricButton.Image = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricCylindricalIlluminanceToIlluminanceCommand_Small");
					MetricButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricCylindricalIlluminanceToIlluminanceCommand_Large");
					break;

				default:
					MetricButton.ItemText = RevitRibbonUI.GetResource("Illuminance");
					MetricButton.Image = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricIlluminanceCommand_Small");
					MetricButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("ChangeMetricIlluminanceCommand_Large");
					break;
			}
		}

		/// <summary>
		/// Public so callers can refresh daylighting controls directly. The panel shows only in
		/// daylighting mode, and null settings are replaced with a new ProjectSettings. Electric
		/// takes precedence over annual: both set gives the electric icons, and neither gives the
		/// plain enabled icons. The same icon goes on the mode item and the parameters button.
		/// </summary>
		public static void RefreshDaylightingUI(View view, ProjectSettings settings)
		{
			if (DaylightingPanel is null) return;

			var mode = view != null ? view.GetCalculationMode() : CalculationMode.Default;
			if (settings is null)
				settings = new ProjectSettings();

			DaylightingPanel.Visible = mode == CalculationMode.Daylighting;

			if (settings.Daylighting.ElectricEnabled)
			{
				DaylightingModeButton.Image = RevitRibbonUI.GetRibbonButtonImage("DaylightingElectricEnabled_Small");
				DaylightingModeButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("DaylightingElectricEnabled_Large");
			}
			else if (settings.Daylighting.AnnualDaylightEnabled)
			{
				DaylightingModeButton.Image = RevitRibbonUI.GetRibbonButtonImage("DaylightingAnnualEnabled_Small");
				DaylightingModeButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("DaylightingAnnualEnabled_Large");
			}
			else
			{
				DaylightingModeButton.Image = RevitRibbonUI.GetRibbonButtonImage("DaylightingEnabled_Small");
				DaylightingModeButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("DaylightingEnabled_Large");
			}


			if (settings.Daylighting.ElectricEnabled)
			{
				DaylightingParametersButton.Image = RevitRibbonUI.GetRibbonButtonImage("DaylightingElectricEnabled_Small");
				DaylightingParametersButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("DaylightingElectricEnabled_Large");
			}
			else if (settings.Daylighting.AnnualDaylightEnabled)
			{
				DaylightingParametersButton.Image = RevitRibbonUI.GetRibbonButtonImage("DaylightingAnnualEnabled_Small");
				DaylightingParametersButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("DaylightingAnnualEnabled_Large");
			}
			else
			{
				DaylightingParametersButton.Image = RevitRibbonUI.GetRibbonButtonImage("DaylightingEnabled_Small");
				DaylightingParametersButton.LargeImage = RevitRibbonUI.GetRibbonButtonImage("DaylightingEnabled_Large");
			}

		}

		/// <summary>
		/// Puts the Views split button back on Active View when Create Daylighting Views is
		/// current, so the front never stays on the view-creation command. There is no null guard,
		/// so it must run after CreateCalculatePanel.
		/// </summary>
		private static void RefreshCalculateViewsButton()
		{
			if (ViewsSplitButton.CurrentButton == CreateDaylightingViewsButton)
			{
				ViewsSplitButton.CurrentButton = CalculateActiveViewButton;
			}
		}

		/// <summary>
		/// Renames calc points, then renderings. Only RevitServerException and InternalException
		/// are logged here; if calc point syncing throws one of them, rendering syncing is skipped,
		/// and any other exception reaches the caller.
		/// </summary>
		private static void SyncCalcPointAndRenderingNames(Document document, string exceptionMessage)
		{
			try
			{
				SyncCalcPointNames(document);
				SyncRenderingNames(document);
			}
			catch (RevitServerException ex)
			{
				ex.Log(ExceptionMode.Log, exceptionMessage);
			}
			catch (Autodesk.Revit.Exceptions.InternalException ex)
			{
				ex.Log(ExceptionMode.Log, exceptionMessage);
			}
		}

		/// <summary>
		/// Only definitions whose options enable SyncName are renamed; the rest keep their names.
		/// </summary>
		private static void SyncCalcPointNames(Document document)
		{
			var instances = document.GetCalcPointsDefinitions();
			foreach (var item in instances)
			{
				if (item.CalcPointsSimpleDefinition.Options.SyncName)
				{
					item.SyncName();
				}
			}
		}

		/// <summary>
		/// Orphaned calculations and renderings are deleted before FindAllCalculations, so the
		/// rename loop only sees calculations that are still present.
		/// </summary>
		private static void SyncRenderingNames(Document document)
		{
			var calculationManager = new CalculationManager(document);

			// Delete orphaned calculations and renderings.
			calculationManager.DeleteOrphanedCalculationsAndRenderings();
			var renderings = calculationManager.FindAllCalculations();

			foreach (var item in renderings)
				calculationManager.SyncName(item.Value);
		}

		/// <summary>
		/// Joins the parts with no separator. Any part equal to ProductNameId is passed through
		/// unchanged, and every other part is looked up with GetResource. For example, ("View the",
		/// ProductNameId, "Newsreel") gives resource("View the") + ProductNameId +
		/// resource("Newsreel"). No spaces are added here, and an empty argument list returns an
		/// empty string.
		/// </summary>
		private static string LocalizeText(params string[] text)
		{
			var result = string.Empty;

			foreach (var s in text)
			{
				if (s == ApplicationData.ProductNameId)
				{
					result += s;
				}
				else
				{
					result += RevitRibbonUI.GetResource(s);
				}
			}

			return result;
		}
	}
}
