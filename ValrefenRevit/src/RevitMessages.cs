/*
 * Shows the modal Revit task dialogs that the add-in's commands use to report problems or ask how
 * to proceed, and turns each choice into a simple return value: a bool, an int code, an enum or
 * the raw TaskDialogResult. Every public member is static and follows one pattern: build a dialog
 * in a using block, fill it with text passed through LocalizeOrDefault, show it and map the
 * clicked command link. Some methods also act on the answer. They enable volume computations
 * inside a transaction, open a web page, or store a remembered choice in ApplicationData.Settings
 * and save it through SettingsProvider. OptimizeContentString formats long headed lists, and
 * ShowAndLogException goes through the generic Show overloads before logging. The plain name
 * TaskDialog is aliased to Revit's dialog; only Test builds the project's own UI dialog.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.UI;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using CSDialogResult = System.Windows.Forms.DialogResult;
using TaskDialog = Autodesk.Revit.UI.TaskDialog;
using TaskDialogResult = Autodesk.Revit.UI.TaskDialogResult;
using TaskDialogIcon = Autodesk.Revit.UI.TaskDialogIcon;

namespace Valrefen.Revit
{
    /// <summary>
    /// Container of static dialog helpers, marked Windows-only so platform-compatibility analysis
    /// flags callers that could run on other operating systems.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public sealed class RevitMessages
    {
        /// <summary>
        /// The constructor is private and every member is static, so the class is only ever used
        /// through its type name.
        /// </summary>
        private RevitMessages()
        {
            // Deny instantiation
        }

        /// <summary>
        /// Informational only: shows a title, instruction and content with the default button and
        /// returns once the user closes it. The caller decides whether to stop.
        /// </summary>
        public static void GraphicalViewRequired()
        {
            using (var dialog = new TaskDialog("Non-Graphical View Selected".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Select a graphical view and try again.".LocalizeOrDefault();
                dialog.MainContent = "Select a graphical view (Plan, Elevation, Section, 3D) and retry the command.".LocalizeOrDefault();
                dialog.Show();
            }
        }

        /// <summary>
        /// Same shape as GraphicalViewRequired, worded for commands that need the active view to be
        /// a 3D view.
        /// </summary>
        public static void GraphicalView3dRequired()
        {
            using (var dialog = new TaskDialog("3D View not Selected".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Select a 3D view and try again.".LocalizeOrDefault();
                dialog.MainContent = "Command requires the Active View to be a 3D View".LocalizeOrDefault();
                dialog.Show();
            }
        }
        /// <summary>
        /// Returns true at once when the document already computes volumes. Otherwise it asks the
        /// user, and Enable runs a transaction that switches the setting on. The final return
        /// re-reads the setting instead of trusting the click. So Cancel, closing the dialog, or a
        /// transaction that leaves the setting off all give false.
        /// </summary>
        public static bool ValidateVolumeComputations(Document doc)
        {
            if (AreaVolumeSettings.GetAreaVolumeSettings(doc).ComputeVolumes)
            {
                return true;
            }
            using (var dialog = new TaskDialog("Volume Computations".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Volume Computations must be enabled.".LocalizeOrDefault();
                dialog.MainContent = $"{ApplicationData.ProductNameId} requires room/space volume computations to be enabled for accurate lighting calculations.".LocalizeOrDefault();
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Enable".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Cancel".LocalizeOrDefault());

                var result = dialog.Show();
                if (result == TaskDialogResult.CommandLink1)
                {
                    // The lambda changes the document's area/volume settings, so it must run
                    // inside a named transaction: Revit only allows model changes while a
                    // transaction is open.
                    RevitTransactionWrapper.InvokeTransaction(doc, () => AreaVolumeSettings.GetAreaVolumeSettings(doc).ComputeVolumes = true, "Enable volume computations.".LocalizeOrDefault());
                }
                return AreaVolumeSettings.GetAreaVolumeSettings(doc).ComputeVolumes;
            }
        }

        /// <summary>
        /// Returns true when the active design option is the main model or a primary option.
        /// Otherwise it shows a warning and returns false; no choice in the dialog changes the
        /// result.
        /// </summary>
        public static bool ValidateDesignOptionDefect(Document doc)
        {
            var activeDesignOptionId = DesignOption.GetActiveDesignOptionId(doc);
            bool isMainDesignOption;
            // InvalidElementId means no design option is active, which this method treats as the
            // main model.
            if (activeDesignOptionId == ElementId.InvalidElementId)
            {
                isMainDesignOption = true;
            }
            else
            {
                // A real id is looked up and cast to DesignOption, and its IsPrimary flag decides
                // the outcome.
                var designOption = doc.GetElement(activeDesignOptionId) as DesignOption;
                isMainDesignOption = designOption.IsPrimary;
            }

            if (isMainDesignOption)
            {
                return true;
            }

            using (var dialog = new TaskDialog(ApplicationData.ProductNameId))
            {
                dialog.MainIcon = TaskDialogIcon.TaskDialogIconWarning;
                dialog.MainInstruction = "Command has limited support for Design Options.".LocalizeOrDefault();
                // MainContent is built by appending: a leading line break, the restriction, a
                // blank line, then a heading and two bulleted remedies.
                dialog.MainContent += Environment.NewLine;
                dialog.MainContent += "Rooms, Spaces, Areas, and Regions can only be calculated when the active design option is set to the Main Model or a Primary design option.".LocalizeOrDefault();
                dialog.MainContent += Environment.NewLine;
                dialog.MainContent += Environment.NewLine + "Resolve this issue:".LocalizeOrDefault();
                dialog.MainContent += Environment.NewLine + "    • " + "Change the active design option and restart this command.".LocalizeOrDefault();
                dialog.MainContent += Environment.NewLine + "    • " + "Use the Calulate View command to calculate a comparable 3D View.".LocalizeOrDefault();
                // Only a Close button is offered, so the method returns false whatever the user
                // does.
                dialog.CommonButtons = TaskDialogCommonButtons.Close;
                dialog.Show();
                return false;
            }
        }

        /// <summary>
        /// Checks that the path stored in the settings points to an existing file. If it does not,
        /// a warning is shown and, once Show returns, a web page is opened in the browser. The
        /// method then returns false.
        /// </summary>
        public static bool ValidateAnnualSimulation()
        {
            // FileInfo.Exists reports false for a missing file rather than throwing, which leads
            // to the warning branch.
            var fendavexFile = new FileInfo(ApplicationData.Settings.FendavexFilePath);
            if (fendavexFile.Exists)
            {
                return true;
            }

            using (var dialog = new TaskDialog(ApplicationData.ProductNameId))
            {
                dialog.MainIcon = TaskDialogIcon.TaskDialogIconWarning;
                dialog.MainInstruction = "Annual Simulation requires Fendavex to be installed.".LocalizeOrDefault();
                dialog.CommonButtons = TaskDialogCommonButtons.Close;
                dialog.Show();
                Web.OpenWithBrowser("http://www.vendor.example/AboutFendavex");
                return false;
            }
        }

        /// <summary>
        /// Decides whether several spatial elements are calculated separately (Isolate) or as one
        /// calculation (Combine). A count of 0 or 1 returns Isolate with no dialog and without
        /// reading settings. For larger counts, the stored MultipleElementsMode is returned unless
        /// it is AlwaysAsk, in which case the user picks. Example: count 3 with AlwaysAsk and a
        /// click on Combine returns Combine. Closing the dialog returns None, which differs from
        /// both modes.
        /// </summary>
        public static CalculateMultipleElementsMode GetCalculateMultipleElementsMode(int count)
        {
            if (count <= 1)
            {
                return CalculateMultipleElementsMode.Isolate;
            }

            // All labels are localized before the setting is checked, even when no dialog will be
            // shown.
            string message = "Specify how to calculate multiple Rooms, Spaces, Areas, and/or Regions.".LocalizeOrDefault();

            string title = "Calculate Multiple Areas".LocalizeOrDefault();

            string isolateText = "Isolate".LocalizeOrDefault();
            string isolateDescription = "Perform a separate calculation for each area.  Use this option when the calculations in one area have no effect on the other areas.".LocalizeOrDefault();

            string combineText = "Combine".LocalizeOrDefault();
            string combineDescription = "Perform a single calculation that includes all selected areas.  Use this option when light can pass between areas.".LocalizeOrDefault();

            var mode = ApplicationData.Settings.Calculation.SpatialElements.MultipleElementsMode;
            // Only AlwaysAsk opens the dialog; any other stored value passes straight through to
            // the final return unchanged.
            if (mode == CalculateMultipleElementsMode.AlwaysAsk)
            {
                using (var dialog = new TaskDialog("Calculate Multiple".LocalizeOrDefault()))
                {
                    dialog.MainInstruction = title;
                    dialog.MainContent = message;
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, isolateText, isolateDescription);
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, combineText, combineDescription);

                    switch (dialog.Show())
                    {
                        case TaskDialogResult.CommandLink1:
                            return CalculateMultipleElementsMode.Isolate;

                        case TaskDialogResult.CommandLink2:
                            return CalculateMultipleElementsMode.Combine;
                        // Any result other than the two links, such as closing the dialog with its
                        // close box, maps to None.
                        default:
                            return CalculateMultipleElementsMode.None;
                    }
                }
            }

            return mode;
        }

        /// <summary>
        /// Same decision flow as GetCalculateMultipleElementsMode, worded for creating calc point
        /// instances. Isolate makes one instance per area, and Combine makes a single instance from
        /// all selected areas. A count of 1 or less returns Isolate without a dialog.
        /// </summary>
        public static CalculateMultipleElementsMode GetMultipleCalcPointsBoundariesMode(int count)
        {
            if (count <= 1)
            {
                return CalculateMultipleElementsMode.Isolate;
            }

            var title = "Create Multiple Calc Points".LocalizeOrDefault();
            var message = "Specify how many calc point instances to create.".LocalizeOrDefault();

            string isolateText = "Isolate".LocalizeOrDefault();
            string isolateDescription = "Create a separate calc points instance for each area (with the same calc points options).".LocalizeOrDefault();

            string combineText = "Combine".LocalizeOrDefault();
            string combineDescription = "Create a single calc points instance from the selected areas.".LocalizeOrDefault();

            // Reads the same MultipleElementsMode setting as the calculation prompt, so one stored
            // choice governs both prompts.
            var mode = ApplicationData.Settings.Calculation.SpatialElements.MultipleElementsMode;
            if (mode == CalculateMultipleElementsMode.AlwaysAsk)
            {
                using (var dialog = new TaskDialog("Calculate Multiple".LocalizeOrDefault()))
                {
                    dialog.MainInstruction = title;
                    dialog.MainContent = message;
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, isolateText, isolateDescription);
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, combineText, combineDescription);

                    switch (dialog.Show())
                    {
                        case TaskDialogResult.CommandLink1:
                            return CalculateMultipleElementsMode.Isolate;

                        case TaskDialogResult.CommandLink2:
                            return CalculateMultipleElementsMode.Combine;
                        default:
                            return CalculateMultipleElementsMode.None;
                    }
                }
            }

            return mode;
        }

        /// <summary>
        /// Reports that none of the given boundaries is usable and offers no choice. Here the
        /// optional extra text goes before the list of names, whereas InvalidCalculationRegions
        /// puts it after.
        /// </summary>
        public static void NoValidCalculationRegions(IEnumerable<BoundaryElement> elements, string additionalText = "")
        {
            using (var dialog = new TaskDialog("Invalid Calculation Boundaries".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "No Valid Calculation Boundaries".LocalizeOrDefault();
                dialog.MainContent = "Calculation boundaries must be closed loops that do not self-instersect.".LocalizeOrDefault();
                dialog.MainContent += Environment.NewLine;
                dialog.MainContent += Environment.NewLine + "The following boundaries are invalid: ".LocalizeOrDefault();
                dialog.MainContent += Environment.NewLine;
                if (!string.IsNullOrEmpty(additionalText))
                {
                    dialog.MainContent += Environment.NewLine + Environment.NewLine + additionalText;
                }
                // Names are joined with commas into one string. The Wrap extension splits that
                // string into pieces (argument 100), and the pieces are joined with line breaks.
                // Example: boundaries A, B and C give the text "A, B, C".
                var boundaryNames = string.Join(Environment.NewLine, string.Join(", ", elements.Select(e => e.Name)).Wrap(100));
                dialog.MainContent += Environment.NewLine + boundaryNames;
                dialog.Show();
            }
        }

        /// <summary>
        /// Lists the invalid boundaries and returns true only when the user picks Calculate, which
        /// per the link text means continuing with those boundaries left out. When allowContinue is
        /// false that link is never added, so the method can only return false.
        /// </summary>
        public static bool InvalidCalculationRegions(IEnumerable<BoundaryElement> elements, bool allowContinue = true, string additionalText = "")
        {
            using (var dialog = new TaskDialog("Invalid Calculation Boundaries".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Invalid Calculation Boundaries".LocalizeOrDefault();
                dialog.MainContent = "Calculation boundaries must be closed loops that do not self-instersect.".LocalizeOrDefault();
                dialog.MainContent += Environment.NewLine;
                dialog.MainContent += Environment.NewLine + "The following boundaries are invalid:".LocalizeOrDefault() + " ";
                dialog.MainContent += Environment.NewLine;
                var boundaryNames = string.Join(Environment.NewLine, string.Join(", ", elements.Select(e => e.Name)).Wrap(100));
                dialog.MainContent += Environment.NewLine + boundaryNames;
                if (!string.IsNullOrEmpty(additionalText))
                {
                    dialog.MainContent += Environment.NewLine + Environment.NewLine + additionalText;
                }
                if (allowContinue)
                {
                    // CommandLink1 exists only in this branch, while Cancel is always
                    // CommandLink2, so the comparison below stays correct either way.
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Calculate".LocalizeOrDefault(), @"Invalid boundaries will be excluded from the calculation.".LocalizeOrDefault());
                }
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Cancel".LocalizeOrDefault());

                var result = dialog.Show();
                return (result == TaskDialogResult.CommandLink1);
            }
        }

        /// <summary>
        /// Offers a single Ok link; the result of Show is not used.
        /// </summary>
        public static void CannotRayTraceMessage()
        {
            using (var dialog = new TaskDialog("Cannot Raytrace".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Raytrace not available in illuminance display mode".LocalizeOrDefault();
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Ok");
                dialog.Show();
            }
        }

        /// <summary>
        /// Overload for one element: its Name is placed into the message, and a footer names the
        /// tool to use for placing points. Offers Close only and returns nothing.
        /// </summary>
        public static void AccessNonExistentCalcPoints(BoundaryElement name)
        {
            using (var dialog = new TaskDialog("No Calc Points".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Calc Points Do Not Exist".LocalizeOrDefault();
                dialog.MainContent = ("There are no calc points instances associated with the current element - " + name.Name + ". Calculation will be executed, but the results will not be available in Revit.").LocalizeOrDefault();
                dialog.CommonButtons = TaskDialogCommonButtons.Close;
                dialog.FooterText = "Use only the ElumTools > AddPoints tool for placing points.".LocalizeOrDefault();
                dialog.Show();
            }
        }

        /// <summary>
        /// Variant for a selection of several elements: the same Close-only dialog, without a name
        /// or footer.
        /// </summary>
        public static void AccessNonExistentCalcPoints()
        {
            using (var dialog = new TaskDialog("No Calc Points".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Calc Points Do Not Exist".LocalizeOrDefault();
                dialog.MainContent = "There are no calc points instances associated with the selected elements.".LocalizeOrDefault();
                dialog.CommonButtons = TaskDialogCommonButtons.Close;
                dialog.Show();
            }
        }

        /// <summary>
        /// Returns a code for the user's choice: 1 for area-based points, 2 for line-based points,
        /// and -1 for Cancel or for closing the dialog. Cancel sits on CommandLink4, the same link
        /// the region variant uses, so codes 1 and 2 mean the same in both methods.
        /// </summary>
        public static int AccessNonExistentBoundaryCalcPointsAndAllowNew()
        {
            using (var dialog = new TaskDialog("No Calculation Points".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Calculation Points Do Not Exist".LocalizeOrDefault();
                dialog.MainContent = "There are no calculation points instances associated with the selected elements.".LocalizeOrDefault();
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Add Area-Based Points".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Add Line-Based Points".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink4, "Cancel");

                switch (dialog.Show())
                {
                    case TaskDialogResult.CommandLink1:
                        return 1;
                    case TaskDialogResult.CommandLink2:
                        return 2;

                    default:
                        return -1;
                }
            }
        }

        /// <summary>
        /// Region variant of the prompt above with a third option. It returns 1, 2 or 3 for
        /// area-based, line-based or projected points, and -1 for Cancel (CommandLink4) or for
        /// closing the dialog.
        /// </summary>
        public static int AccessNonExistentRegionCalcPointsAndAllowNew()
        {
            using (var dialog = new TaskDialog("No Calculation Points".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Calculation Points Do Not Exist".LocalizeOrDefault();
                dialog.MainContent = "There are no calculation points instances associated with the selected elements.".LocalizeOrDefault();
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Add Area-Based Points".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Add Line-Based Points".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink3, "Add Projected Points".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink4, "Cancel".LocalizeOrDefault());

                switch (dialog.Show())
                {
                    case TaskDialogResult.CommandLink1:
                        return 1;
                    case TaskDialogResult.CommandLink2:
                        return 2;
                    case TaskDialogResult.CommandLink3:
                        return 3;
                    default:
                        return -1;
                }
            }
        }

        /// <summary>
        /// Returns true only when the user chooses to add projected points; Cancel and any other
        /// result give false.
        /// </summary>
        public static bool AccessNonExistentProjectedPointsAndAllowNew()
        {
            using (var dialog = new TaskDialog("No Calculation Points".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Calculation Points Do Not Exist";
                dialog.MainContent = "There are no calculation points instances associated with the selected elements.".LocalizeOrDefault();
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Add Projected Points".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Cancel".LocalizeOrDefault());

                switch (dialog.Show())
                {
                    case TaskDialogResult.CommandLink1:
                        return true;
                    case TaskDialogResult.CommandLink2:
                        return false;
                    default:
                        return false;
                }
            }
        }

        /// <summary>
        /// Asks whether to edit the existing instances or add another. When count is 0 or less, the
        /// dialog is never shown and CommandLink2 (Add New) is returned directly, so the caller
        /// handles both cases through one result. With count above 0, the raw TaskDialogResult is
        /// returned, which can be neither link if the user closes the dialog.
        /// </summary>
        public static TaskDialogResult EditExistingCalcPoints(string name, int count)
        {
            using (var dialog = new TaskDialog("Existing Calc Points".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Calc Points Already Exist".LocalizeOrDefault();
                dialog.MainContent = name + " " + "Is already associated with one or more calc points instances.".LocalizeOrDefault();
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Edit Existing".LocalizeOrDefault(), "Edit one or more existing calc points instances.".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Add New".LocalizeOrDefault(), @"Add a new calc points instance in addition to the existing instances.  The new instance may be created in the same place as an existing instance.".LocalizeOrDefault());
                // The dialog is built before this check, but Show only runs when count is
                // positive; example: count 0 returns CommandLink2 with nothing displayed.
                return (count > 0) ? dialog.Show() : TaskDialogResult.CommandLink2;
            }
        }

        /// <summary>
        /// Warns that the listed calculation sets are already in the calculation manager. It
        /// returns true when the user picks blocking the result export and false when they allow
        /// it.
        /// </summary>
        public static bool BatchCalculationStartedWithModifiedObjects(List<RoomGroup> instances)
        {
            var result = false;
            using (var dialog = new TaskDialog("Batch calculation warning".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "The following calculation sets already in calculation manager".LocalizeOrDefault();
                // Names are deduplicated, so a set that appears several times in the list is shown
                // once.
                var calculationSets = instances.Select(c => c.Name).Distinct().ToList();
                // No description is passed, so the formatted content opens with a line break
                // before the single heading.
                dialog.MainContent = OptimizeContentString(null, new[] { "Calculation sets" }, new[] { calculationSets });

                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Block Calculation Result Export (Recommended)".LocalizeOrDefault(), "You must re-export the calculation sets to ensure results in Revit are accurate and up to date.".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Allow Calculation Result Export (Results May Be Outdated)".LocalizeOrDefault(), "Export with current results, which may not reflect the latest model changes.".LocalizeOrDefault());
                // With cancellation disabled, the dialog is left through one of the two links
                // rather than Escape or the close box.
                dialog.AllowCancellation = false;

                if (dialog.Show() == TaskDialogResult.CommandLink1)
                {
                    result = true;
                }
            }
            return result;
        }

        /// <summary>
        /// Lists calc point definitions and renderings whose results are now outdated, and returns
        /// true when the user picks Reset Results. If the verification box is ticked, the choice
        /// becomes permanent: invalidation is enabled or disabled to match, alerts are turned off,
        /// and the settings are saved. Example: ticking the box and picking Ignore stores Enabled
        /// false and ShowAlerts false.
        /// </summary>
        public static bool ConfirmCalcPointInvalidation(List<CalcPointsDefinitionInstance> instances, List<CalculationInfo> calculations)
        {
            var result = false;
            using (var dialog = new TaskDialog("Reset Calculation Points Results".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "The following calculation results are no longer valid:".LocalizeOrDefault();
                // Calc point definition names are sorted alphabetically; duplicates are kept.
                var calcPoints = instances.Select(i => i.CalcPointsDefinition.Name).OrderBy(x => x).ToList();
                List<string> renderings;
                // Only calculations with a radiosity solution file count as renderings; their
                // descriptions are then deduplicated.
                renderings = calculations.Where(c => c.RadiositySolutionFileInfo != null).Select(c => c.NameDescription).ToList();
                renderings = renderings.Distinct().ToList();
                dialog.MainContent = OptimizeContentString(null, new[] { "Calculation Points:", "Renderings:".LocalizeOrDefault() }, new[] { calcPoints, renderings });
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Reset Results (recommended)".LocalizeOrDefault(), "Recalculate to get updated results.".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Ignore".LocalizeOrDefault());
                dialog.AllowCancellation = false;
                dialog.VerificationText = "Do not show me this message again (remember my choice).".LocalizeOrDefault();
                dialog.FooterText = $"The Reset Results feature may be adjusted in {ApplicationData.ProductNameId} settings.".LocalizeOrDefault();

                if (dialog.Show() == TaskDialogResult.CommandLink1)
                {
                    result = true;
                }
                // This runs after Show returns, so the stored Enabled value matches the link just
                // clicked.
                if (dialog.WasVerificationChecked())
                {
                    ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.Enabled = result;
                    ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.ShowAlerts = false;
                    ApplicationData.SettingsProvider.Save(ApplicationData.Settings);
                }
            }
            return result;
        }

        /// <summary>
        /// Formats headed lists for a dialog body. Each non-empty list gets its heading (matched by
        /// index), a blank line, then its items; an empty list is skipped together with its
        /// heading. When the total item count over all lists is 12 or fewer, each item goes on its
        /// own line, indented by eight spaces. Above 12, each list's items are joined on one line
        /// with "; " and no indent. Example: 3 calc points and 0 renderings give one "Calculation
        /// Points:" block of three indented lines.
        /// </summary>
        private static string OptimizeContentString(string description, IEnumerable<string> headings, IEnumerable<IEnumerable<string>> lists)
        {
            var indent = Strings.Space(8);
            int listCountWarningThreshold = 12;
            string content;
            // The threshold compares the total over every list, not each list alone. Example:
            // lists of 7 and 6 items (13 in total) are both flattened with semicolons, though
            // neither exceeds 12 by itself.
            var totalCount = lists.SelectMany(x => x).Count();
            // A null description becomes an empty string when concatenated, so the content then
            // starts with the line break alone.
            content = description;
            content += Environment.NewLine;
            for (int i = 0, loopTo = lists.Count() - 1; i <= loopTo; i++)
            {
                // ElementAt re-walks the sequence for each index; the callers in this class pass
                // small arrays.
                var list = lists.ElementAt(i);
                if (list.Count() > 0)
                {
                    IEnumerable<string> labels;
                    if (totalCount > listCountWarningThreshold)
                    {
                        labels = list;
                    }
                    else
                    {
                        labels = list.Select(s => indent + s);
                    }
                    // ElementAtOrDefault gives null when there are fewer headings than lists, and
                    // a null heading adds no text.
                    if (string.IsNullOrEmpty(content))
                    {
                        content = headings.ElementAtOrDefault(i);
                    }
                    else
                    {
                        content += Environment.NewLine + headings.ElementAtOrDefault(i);
                    }
                    content += Environment.NewLine;
                    // The separator follows the same threshold as the indentation choice above, so
                    // flattened items are also not indented.
                    content += Environment.NewLine + string.Join(totalCount > listCountWarningThreshold ? "; " : Environment.NewLine, labels);
                    content += Environment.NewLine;
                }
            }
            return content;
        }

        /// <summary>
        /// Returns 1, 2 or 3 for selecting regions, drawing a region or selecting elements as the
        /// projection footprint, and -1 when the dialog is closed without a choice.
        /// </summary>
        public static int ProjectedCalcPointsMode()
        {
            using (var dialog = new TaskDialog("Projection Footprint".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Projection Footprint".LocalizeOrDefault();
                dialog.MainContent = "Determine the footprint for calculation point projection.".LocalizeOrDefault();
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Select Regions".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Draw Region".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink3, "Select Elements".LocalizeOrDefault());

                switch (dialog.Show())
                {
                    case TaskDialogResult.CommandLink1:
                        return 1;
                    case TaskDialogResult.CommandLink2:
                        return 2;
                    case TaskDialogResult.CommandLink3:
                        return 3;
                    default:
                        return -1;
                }
            }
        }

        /// <summary>
        /// Lists calculation point instances that are hidden in the working 3D view and explains
        /// the view-visibility filter. It always returns true once the user closes the dialog, so
        /// the result carries no choice.
        /// </summary>
        public static bool InvisibleCalcPointsFamilyMessage(IEnumerable<string> instanceNames)
        {
            {
                using (var dialog = new TaskDialog("Invisible Calculation Points".LocalizeOrDefault()))
                {
                    // The view name comes from ApplicationData for the working-view key and is
                    // appended, unlocalized, after the localized sentence fragment.
                    var view3DName = ApplicationData.get_ElumToolsWorkingViewName(ElumToolsWorkingView.WorkingView);
                    dialog.MainInstruction = "Calculation point family instances not visible in the".LocalizeOrDefault() + " " + view3DName;
                    var description = "Only instances which are visible are considered when Filter by View Visibility is enabled.";
                    // The whole formatted content, instance names included, is passed to
                    // LocalizeOrDefault as one string.
                    dialog.MainContent = OptimizeContentString(description, new[] { "Hidden Calculation Points:" }, new[] { instanceNames }).LocalizeOrDefault();
                    dialog.MainContent += Environment.NewLine + "Resolve this issue:".LocalizeOrDefault();
                    dialog.MainContent += Environment.NewLine + "    • Make the instances visible or;".LocalizeOrDefault();
                    dialog.MainContent += Environment.NewLine + "    • Disable Filter by View Visibility in Settings.".LocalizeOrDefault();
                    dialog.Show();
                    return true;
                }
            }
        }

        /// <summary>
        /// Asks which kind of face the points are placed on and returns options with the matching
        /// FaceBasedPlacementType. If the dialog is closed without a choice, the options keep
        /// whatever their constructor set.
        /// </summary>
        public static PromptForFamilyInstancePlacementOptions PromptUserForPlacementOption()
        {
            using (var dialog = new TaskDialog("Place Calculation Points".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Select face type...".LocalizeOrDefault();
                dialog.MainContent = "Place calculation points on...".LocalizeOrDefault();
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Vertical Planar Face".LocalizeOrDefault());
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Planar Face".LocalizeOrDefault());
                dialog.VerificationText = "Do not show me this message again (remember my choice).".LocalizeOrDefault();
                dialog.FooterText = "The Planar Face points placement mode may be adjusted in settings.".LocalizeOrDefault();

                var options = new PromptForFamilyInstancePlacementOptions();
                var result = dialog.Show();
                switch (result)
                {
                    case TaskDialogResult.CommandLink1:
                        {
                            options.FaceBasedPlacementType = FaceBasedPlacementType.PlaceOnVerticalFace;
                            break;
                        }

                    case TaskDialogResult.CommandLink2:
                        {
                            options.FaceBasedPlacementType = FaceBasedPlacementType.PlaceOnFace;
                            break;
                        }
                }
                // When the box is ticked, the chosen face type is also stored as the default
                // placement mode and the settings are saved. Closing without a choice still saves
                // the settings but changes no mode.
                if (dialog.WasVerificationChecked())
                {
                    switch (result)
                    {
                        case TaskDialogResult.CommandLink1:
                            {
                                ApplicationData.Settings.Calculation.CalcPoints.PlanarFacePointsPlacementMode = CalcPointsSettings.FaceBasedPlacementMode.VerticalFace;
                                break;
                            }

                        case TaskDialogResult.CommandLink2:
                            {
                                ApplicationData.Settings.Calculation.CalcPoints.PlanarFacePointsPlacementMode = CalcPointsSettings.FaceBasedPlacementMode.Face;
                                break;
                            }
                    }
                    ApplicationData.SettingsProvider.Save(ApplicationData.Settings);
                }
                return options;
            }
        }

        /// <summary>
        /// Warns that some luminaires are hidden in the luminaires working view, using the caller's
        /// name as the dialog title. It returns true only when the user picks Calculate
        /// (CommandLink2). Cancel sits on CommandLink1 here, and any other result also returns
        /// false.
        /// </summary>
        public static bool InvisibleLuminairesMessage(string name, List<LuminaireFamilyInstance> invisibleLuminaires, int totalLuminairesCount)
        {
            {
                using (var dialog = new TaskDialog(name))
                {
                    var viewName = ApplicationData.get_ElumToolsWorkingViewName(ElumToolsWorkingView.LuminairesView);
                    dialog.MainInstruction = $"There are hidden luminaires in the {viewName}".LocalizeOrDefault();
                    dialog.MainContent = $"ElumTools requires all luminaires to be visible in the {viewName}".LocalizeOrDefault();
                    dialog.MainContent += Environment.NewLine;
                    // Example: 2 hidden out of 10 luminaires adds a line "2 / 10 luminaires in
                    // <name> were hidden."
                    dialog.MainContent += $"{Environment.NewLine}    {invisibleLuminaires.Count} / {totalLuminairesCount}  {"luminaires in".LocalizeOrDefault()}  {name}  were hidden.";
                    dialog.MainContent += Environment.NewLine;
                    // Hidden luminaires are grouped by family and type name, and each group
                    // becomes one line with its count. Example: two instances of family F type T
                    // and one of family G type U give "(2) F T" and "(1) G U".
                    var instances = invisibleLuminaires.GroupBy(luminaire => $"{luminaire.FamilyName}    {luminaire.SymbolName}");
                    var instanceNames = string.Join(Environment.NewLine, instances.Select(g => $"    ({g.Count()})    {g.Key}"));
                    dialog.MainContent += Environment.NewLine + instanceNames;
                    dialog.MainContent += Environment.NewLine;
                    dialog.MainContent += Environment.NewLine + "Resolve this issue:".LocalizeOrDefault();
                    dialog.MainContent += Environment.NewLine + "    • " + "Ensure all worksets containing luminaires are visible.".LocalizeOrDefault();
                    dialog.MainContent += Environment.NewLine + "    • " + "Set the Design Option in Visbility Graphics to Automatic.".LocalizeOrDefault();
                    dialog.MainContent += Environment.NewLine + "    • " + "Disable View Templates, Phase Filters, Crop Regions, Scope Boxes, etc.".LocalizeOrDefault();
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Cancel".LocalizeOrDefault(), $"All luminaires should be made visible in the {viewName}.".LocalizeOrDefault());
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Calculate".LocalizeOrDefault(), @"Hidden luminaires will not contribute to lighting calculations.  Results may be incorrect.".LocalizeOrDefault());
                    dialog.VerificationText = "Do not show me this message again".LocalizeOrDefault();
                    dialog.FooterText = $"The Show Luminaire Alerts feature may be disabled in {ApplicationData.ProductNameId} settings.".LocalizeOrDefault();

                    // Returning here means a ticked verification box is ignored when the user
                    // cancels; only a Calculate choice can switch alerts off.
                    if (dialog.Show() != TaskDialogResult.CommandLink2)
                    {
                        return false;
                    }
                    if (dialog.WasVerificationChecked())
                    {
                        // When the luminaire settings section is null, nothing is changed or
                        // saved, so the ticked box then has no effect.
                        if (ApplicationData.Settings.Calculation.Luminaires != null)
                        {
                            ApplicationData.Settings.Calculation.Luminaires.ShowLuminaireAlerts = false;
                            ApplicationData.SettingsProvider.Save(ApplicationData.Settings);
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Same Cancel/Calculate contract as InvisibleLuminairesMessage: true only for Calculate.
        /// Here the remedies are the Cancel link's description rather than the main content.
        /// </summary>
        public static bool NoValidLuminairesMessage(string name)
        {
            {
                using (var dialog = new TaskDialog(name))
                {
                    dialog.MainInstruction = "There were no valid luminaires in".LocalizeOrDefault() + " " + name + ".";
                    var additionalText = "Resolve this issue:".LocalizeOrDefault();
                    // Each bullet mixes localized fragments with the name supplied by the caller.
                    additionalText += $"{Environment.NewLine}    •  {"Place luminaires in".LocalizeOrDefault()} {name}.";
                    additionalText += $"{Environment.NewLine}    •  {"Adjust the size (height, etc.) of".LocalizeOrDefault()} {name} {"to include existing luminaires.".LocalizeOrDefault()}";
                    additionalText += Environment.NewLine + "    •  " + "Use Luminaire Manager to assign valid photometry to existing luminaires.".LocalizeOrDefault();
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Cancel".LocalizeOrDefault(), additionalText);
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Calculate".LocalizeOrDefault(), @"Invalid luminaires will not contribute to lighting calculations.  Results may be incorrect.".LocalizeOrDefault());
                    dialog.VerificationText = "Do not show me this message again".LocalizeOrDefault();
                    dialog.FooterText = $"The Show Luminaire Alerts feature may be disabled in {ApplicationData.ProductNameId} settings.".LocalizeOrDefault();

                    if (dialog.Show() != TaskDialogResult.CommandLink2)
                    {
                        return false;
                    }
                    if (dialog.WasVerificationChecked())
                    {
                        if (ApplicationData.Settings.Calculation.Luminaires != null)
                        {
                            ApplicationData.Settings.Calculation.Luminaires.ShowLuminaireAlerts = false;
                            ApplicationData.SettingsProvider.Save(ApplicationData.Settings);
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Reports luminaires without valid photometry, grouped by family and type with counts as
        /// in InvisibleLuminairesMessage. It returns true only for Calculate. Ticking the
        /// verification box together with Calculate turns luminaire alerts off and saves the
        /// settings.
        /// </summary>
        public static bool InvalidLuminairesMessage(string name, List<LuminaireFamilyInstance> invalidLuminaires, int totalLuminairesCount)
        {
            {
                using (var dialog = new TaskDialog(name))
                {
                    dialog.MainInstruction = "Invalid Luminaires".LocalizeOrDefault();
                    // Content is appended from the dialog's initial value. The first line is the
                    // invalid-to-total ratio; example: 4 of 20 gives "4 / 20 luminaires in <name>
                    // were invalid."
                    dialog.MainContent += $"    {invalidLuminaires.Count} / {totalLuminairesCount}  {"luminaires in".LocalizeOrDefault()}  {name}  {"were invalid".LocalizeOrDefault()}.{Environment.NewLine}{Environment.NewLine}";
                    dialog.MainContent += "Luminaires must have valid photometry assigned to perform accurate lighting calculations.  The following luminaires do not have valid photometry:".LocalizeOrDefault() + Environment.NewLine;
                    var instances = invalidLuminaires.GroupBy(luminaire => $"{luminaire.FamilyName}    {luminaire.SymbolName}");
                    var instanceNames = string.Join(Environment.NewLine, instances.Select(g => $"    ({g.Count()})    {g.Key}"));
                    dialog.MainContent += Environment.NewLine + instanceNames;
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Cancel".LocalizeOrDefault(), "Use Luminaire Manager to assign valid photometry to Luminaire Family Types. ".LocalizeOrDefault());
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Calculate".LocalizeOrDefault(), @"Invalid luminaires will not contribute to lighting calculations.  Results may be incorrect.".LocalizeOrDefault());
                    dialog.VerificationText = "Do not show me this message again".LocalizeOrDefault();
                    dialog.FooterText = $"The Show Luminaire Alerts feature may be disabled in {ApplicationData.ProductNameId} settings.".LocalizeOrDefault();

                    if (dialog.Show() != TaskDialogResult.CommandLink2)
                    {
                        return false;
                    }
                    if (dialog.WasVerificationChecked())
                    {
                        if (ApplicationData.Settings.Calculation.Luminaires != null)
                        {
                            ApplicationData.Settings.Calculation.Luminaires.ShowLuminaireAlerts = false;
                            ApplicationData.SettingsProvider.Save(ApplicationData.Settings);
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Tells the user that invalid of total calculation point instances were not placed by the
        /// tool and will be removed. The only link is Proceed and the result is not used, so the
        /// user cannot decline.
        /// </summary>
        public static void InvalidCalcPointFamilyMessage(int invalid, int total)
        {
            using (var dialog = new TaskDialog("Calculation Points".LocalizeOrDefault()))
            {
                dialog.MainInstruction = " Invalid Calculation Point Family Instances".LocalizeOrDefault();
                dialog.MainContent = $"{invalid} / {total} {"calculation point family instances are invalid because they were not placed by ElumTools.".LocalizeOrDefault()}";
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Proceed".LocalizeOrDefault(), @"Invalid instances will be removed.".LocalizeOrDefault());
                dialog.Show();
            }
        }

        /// <summary>
        /// Informational dialog saying that worksharing settings prevent editing luminaires; its
        /// single link closes it and nothing is returned.
        /// </summary>
        public static void CannotEditLuminairesMessage()
        {
            using (var dialog = new TaskDialog("Cannot edit luminaires".LocalizeOrDefault()))
            {
                dialog.MainInstruction = "Cannot edit luminaires due to worksharing settings.".LocalizeOrDefault();
                dialog.MainContent = "•   " + "All Lighting Fixture Types and Instances must be editable during project initializtion.".LocalizeOrDefault();
                dialog.MainContent += Environment.NewLine + "•   " + "Please adjust your worksharing settings and try the command again.".LocalizeOrDefault();
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Cancel");
                dialog.Show();
            }
        }

        /// <summary>
        /// Returns true when the user accepts loading the photometric file under the new label
        /// (Proceed) and false for Cancel. Any other result, such as closing the dialog, falls out
        /// of the switch to the final false.
        /// </summary>
        public static bool OverrideConflictingPhotometricFileNameMessage(string originalFileName, string conflictingFileName, string updatedName)
        {
            {
                using (var dialog = new TaskDialog("Conflicting photometric file names".LocalizeOrDefault()))
                {
                    dialog.MainInstruction = $"The selected {originalFileName} file has the same name as the {conflictingFileName} file in the same library.".LocalizeOrDefault();
                    dialog.MainContent = "Luminaire Manager will relabel the file as " + updatedName + " for clarity.  The original file name will not be changed.";
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Proceed".LocalizeOrDefault(), @"Photometric file will be loaded with new label".LocalizeOrDefault());
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Cancel".LocalizeOrDefault(), "Phometric file will not be loaded.  Select a file with a different name.");

                    switch (dialog.Show())
                    {
                        case TaskDialogResult.CommandLink1:
                            return true;
                        case TaskDialogResult.CommandLink2:
                            return false;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Builds a message naming the file's full path and passes it to ShowAndLogException, which
        /// shows the dialog and logs ex; the tuple it returns is discarded.
        /// </summary>
        public static void FileAccessException(FileInfo file, Exception ex)
        {
            var message = "Could not create or edit file,".LocalizeOrDefault();
            message += Environment.NewLine;
            message += Environment.NewLine + file.FullName.ToString();
            message += Environment.NewLine;
            message += Environment.NewLine + "Please check folder permissions and try again.".LocalizeOrDefault();
            ShowAndLogException("File access error".LocalizeOrDefault(), message, ex);
        }

        /// <summary>
        /// Shows a two-link error dialog through the generic Show and always logs the exception.
        /// The tuple's second item is always false because verification is not requested.
        /// </summary>
        public static Tuple<TaskDialogResult, bool> ShowAndLogException(string primaryText, string message, Exception ex)
        {
            IEnumerable<Tuple<string, string>> buttons = new[] { new Tuple<string, string>("Close dialog".LocalizeOrDefault(), "The dialog will be closed and the exception logged".LocalizeOrDefault()) };
            buttons = buttons.Append(new Tuple<string, string>("Show Details".LocalizeOrDefault(), "A detailed error report will be displayed for review".LocalizeOrDefault()));
            // Show skips empty verification and footer strings, so neither appears in this dialog.
            var report = Show(ApplicationData.ProductNameId, primaryText, message, buttons, "", "", false);
            if (report.Item1 == TaskDialogResult.CommandLink2)
            {
                // CommandLink2 logs and shows the detailed report. Every other result logs (and
                // reports, where the user allows it) without showing it.
                ex.Log(Valrefen.Core.ExceptionMode.LogAndShow, message);
                return report;
            }
            else
            {
                ex.Log(Valrefen.Core.ExceptionMode.LogAndReport, message);
                return report;
            }
        }

        public static void SelectionCancelled()
        {
        }

        public static void SelectionCancelled(string selectionType)
        {
        }

        /// <summary>
        /// Warning dialog for a rejected selection; the reason is localized as given and nothing is
        /// returned.
        /// </summary>
        public static void InvalidElementSelection(string reason)
        {
            using (TaskDialog dialog = new TaskDialog((ApplicationData.ProductNameId + " - Invalid Selection").LocalizeOrDefault()))
            {
                dialog.MainIcon = TaskDialogIcon.TaskDialogIconWarning;
                dialog.MainInstruction = "Invalid Element Selected".LocalizeOrDefault();
                dialog.MainContent = reason.LocalizeOrDefault();
                dialog.Show();
            }
        }

        /// <summary>
        /// Warns that the named context is unavailable; the context text is joined into the
        /// sentence before localization.
        /// </summary>
        public static void NullReferenceDetected(string context)
        {
            using (TaskDialog dialog = new TaskDialog((ApplicationData.ProductNameId + " - Error").LocalizeOrDefault()))
            {
                dialog.MainIcon = TaskDialogIcon.TaskDialogIconWarning;
                dialog.MainInstruction = "Operation Cannot Be Completed".LocalizeOrDefault();
                dialog.MainContent = (context + " is not available. Please ensure the document and view are properly initialized.").LocalizeOrDefault();
                dialog.Show();
            }
        }

        /// <summary>
        /// Warning that names the property and the element description; both are inserted into the
        /// sentence before it is localized.
        /// </summary>
        public static void PropertyAccessFailed(string propertyName, string elementInfo)
        {
            using (TaskDialog dialog = new TaskDialog((ApplicationData.ProductNameId + " - Property Access Error").LocalizeOrDefault()))
            {
                dialog.MainIcon = TaskDialogIcon.TaskDialogIconWarning;
                dialog.MainInstruction = "Cannot Access Element Property".LocalizeOrDefault();
                dialog.MainContent = $"Failed to access property '{propertyName}' on {elementInfo}.".LocalizeOrDefault();
                dialog.MainContent += Environment.NewLine + Environment.NewLine;
                dialog.MainContent += "The element may be invalid or the property may not exist.".LocalizeOrDefault();
                dialog.Show();
            }
        }

        /// <summary>
        /// Warning that the described data is required; the description is joined into the sentence
        /// before localization.
        /// </summary>
        public static void RequiredDataMissing(string dataDescription)
        {
            using (TaskDialog dialog = new TaskDialog((ApplicationData.ProductNameId + " - Missing Data").LocalizeOrDefault()))
            {
                dialog.MainIcon = TaskDialogIcon.TaskDialogIconWarning;
                dialog.MainInstruction = "Required Data Missing".LocalizeOrDefault();
                dialog.MainContent = (dataDescription + " is required to complete this operation.").LocalizeOrDefault();
                dialog.Show();
            }
        }

        public static void UserCancelledOperation()
        {
        }

        /// <summary>
        /// Title and instruction include operationName. The reason is shown unlocalized and only
        /// when it is non-empty; otherwise the dialog has an instruction alone.
        /// </summary>
        public static void OperationFailed(string operationName, string reason = null)
        {
            using (TaskDialog dialog = new TaskDialog((ApplicationData.ProductNameId + " - Operation Failed").LocalizeOrDefault()))
            {
                dialog.MainIcon = TaskDialogIcon.TaskDialogIconWarning;
                dialog.MainInstruction = (operationName + " Failed").LocalizeOrDefault();
                if (!string.IsNullOrEmpty(reason))
                    dialog.MainContent = reason;
                dialog.Show();
            }
        }

        /// <summary>
        /// Shows message as the content exactly as given, without localization.
        /// </summary>
        public static void GenericError(string message)
        {
            using (TaskDialog dialog = new TaskDialog((ApplicationData.ProductNameId + " - Error").LocalizeOrDefault()))
            {
                dialog.MainIcon = TaskDialogIcon.TaskDialogIconWarning;
                dialog.MainInstruction = "An Error Occurred".LocalizeOrDefault();
                dialog.MainContent = message;
                dialog.Show();
            }
        }

        /// <summary>
        /// Manual check of the project's own dialog type with one label and five buttons, capped at
        /// MaximumDialogWidth. The name is fully qualified because plain TaskDialog here means
        /// Revit's dialog.
        /// </summary>
        public static void Test()
        {
            var title = "Title";
            var instructionPrimary = "Primary Text";
            var instructionSecondary = "Secondary Text";
            var dialog = new Valrefen.UI.TaskDialog(title, new TaskDialogItemBase[] { new TaskDialogLabel(instructionPrimary, instructionSecondary), new TaskDialogButton("Btn"), new TaskDialogButton("Btn"), new TaskDialogButton("Btn"), new TaskDialogButton("Btn"), new TaskDialogButton("Btn") });
            dialog.MaximumWidth = MaximumDialogWidth;
            dialog.Show();
        }

        /// <summary>
        /// Throws and at once catches an exception, so ShowAndLogException receives an exception
        /// that was actually thrown. The GUID makes each run's message unique. Always returns
        /// Cancelled.
        /// </summary>
        public static Result TestGenericException()
        {
            try
            {
                throw new Exception("This is a test exception.");
            }
            catch (Exception ex)
            {
                var message1 = "This is a multiline test message for the test exception (line 1).";
                var message2 = "This is line 2.";
                message2 += Environment.NewLine + "This is line 3 and is unique:  " + System.Guid.NewGuid().ToString();
                ShowAndLogException(message1, message2, ex);
            }
            return Result.Cancelled;
        }

        /// <summary>
        /// Maximum width given to the custom dialog built in Test.
        /// </summary>
        private static int MaximumDialogWidth = 1024;

        /// <summary>
        /// Shorthand without verification text or footer. The verification state is not requested,
        /// so the tuple's second item is false.
        /// </summary>
        public static Tuple<TaskDialogResult, bool> Show(string title, string primaryText, string secondaryText, IEnumerable<Tuple<string, string>> buttonText)
        {
            return Show(title, primaryText, secondaryText, buttonText, null, null, false);
        }

        /// <summary>
        /// Adds verification and footer text, but no expanded content.
        /// </summary>
        public static Tuple<TaskDialogResult, bool> Show(string title, string primaryText, string secondaryText, IEnumerable<Tuple<string, string>> buttonText, string verificationText, string footerText, bool checkVerification)
        {
            return Show(title, primaryText, secondaryText, buttonText, verificationText, footerText, null, checkVerification);
        }

        /// <summary>
        /// Core overload. Button tuples hold (label, description) and are mapped by position:
        /// indexes 0 to 3 become CommandLink1 to CommandLink4, and further entries are ignored. A
        /// null entry skips only its slot; example: {A, null, C} produces links 1 and 3.
        /// Cancellation is disabled. Returns the result, plus the verification checkbox state when
        /// checkVerification is true, otherwise false.
        /// </summary>
        public static Tuple<TaskDialogResult, bool> Show(string title, string primaryText, string secondaryText, IEnumerable<Tuple<string, string>> buttonText, string verificationText, string footerText, string detailedContent, bool checkVerification)
        {
            using (TaskDialog dialog = new TaskDialog(title))
            {
                dialog.MainInstruction = primaryText;
                dialog.MainContent = secondaryText;

                // ElementAtOrDefault yields null past the end of the sequence, so fewer than four
                // tuples simply add fewer links.
                if (buttonText.ElementAtOrDefault(0) != null)
                {
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, buttonText.ElementAtOrDefault(0).Item1, buttonText.ElementAtOrDefault(0).Item2);
                }

                if (buttonText.ElementAtOrDefault(1) != null)
                {
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, buttonText.ElementAtOrDefault(1).Item1, buttonText.ElementAtOrDefault(1).Item2);
                }

                if (buttonText.ElementAtOrDefault(2) != null)
                {
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink3, buttonText.ElementAtOrDefault(2).Item1, buttonText.ElementAtOrDefault(2).Item2);
                }

                if (buttonText.ElementAtOrDefault(3) != null)
                {
                    dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink4, buttonText.ElementAtOrDefault(3).Item1, buttonText.ElementAtOrDefault(3).Item2);
                }
                dialog.AllowCancellation = false;

                // IsNullOrEmpty is called here as an extension, so null and empty texts are both
                // skipped and the dialog keeps its defaults.
                if (!verificationText.IsNullOrEmpty())
                {
                    dialog.VerificationText = verificationText;
                }
                if (!footerText.IsNullOrEmpty())
                {
                    dialog.FooterText = footerText;
                }
                if (!detailedContent.IsNullOrEmpty())
                {
                    dialog.ExpandedContent = detailedContent;
                }
                var result = dialog.Show();
                // The checkbox is only queried when the caller asked for it; otherwise the second
                // item is false even if the box was ticked.
                return (checkVerification) ? new (result, dialog.WasVerificationChecked()) : new (result, false);
            }
        }
    }
}
