/*
 * Asks the user to confirm, then strips ElumTools calculations, radiosity solution files, working
 * views, calc points families, analysis display styles, view results info, extensible storage and
 * project parameters from one Revit document. The constructor captures the document's stored
 * ElumTools version and the running assembly's file version and exposes them to callers, but
 * Sanitize itself never reads them. Sanitize goes through ConfirmSanitization first, runs the
 * deletions in a fixed order inside one try block, and ends with ConfirmCompletion. It returns
 * true only when the user confirmed and every deletion finished without throwing.
 */
using System;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;

using Autodesk.Revit.DB;

using Valrefen.Core;
using Valrefen.Graphics;
using Valrefen.Revit;

using UI = Valrefen.UI;

namespace ElumTools
{
    /// <summary>
    /// Removes every piece of ElumTools data from a single open project, but only after the user
    /// confirms.
    /// </summary>
    [SupportedOSPlatform("windows")]
    class ElumToolsDocumentSanitizer
    {
        Document Doc { get; set; }

        /// <summary>
        /// Read once in the constructor, so later changes to the document's stored version are not
        /// reflected here.
        /// </summary>
        Version _StartingVersion;
        public Version StartingVersion => _StartingVersion;

        public bool StartingVersionInitialized
        {
            get
            {
                if (StartingVersion == null)
                {
                    return false;
                }

                // A default Version is 0.0, so a document with no stored version, or a zero one,
                // counts as uninitialized.
                return StartingVersion > new Version();
            }
        }

        /// <summary>
        /// Taken from the running assembly rather than from the document, so it describes the
        /// installed tool, not the project.
        /// </summary>
        Version _TargetVersion;
        public Version TargetVersion => _TargetVersion;

        public ElumToolsDocumentSanitizer(Document doc)
        {
            Doc = doc;
            _StartingVersion = doc.ElumToolsVersion();
            _TargetVersion = AssemblyData.FileVersion;
        }

        /// <summary>
        /// Returns false without touching the document when the user declines or more than one
        /// document is loaded. After the first deletion, a failure returns false but leaves the
        /// earlier deletions in place.
        /// </summary>
        public bool Sanitize()
        {
            if (ConfirmSanitization())
            {
                try
                {
                    // Any exception thrown here stops the rest of the deletions; it is logged, and
                    // false is returned.
                    CalculationManager calculationMgr = new CalculationManager(Doc);

                    // These deletions are not independent of each other. Since they share one try
                    // block, a throw in any of them leaves every later item in the sequence in the
                    // document.
                    calculationMgr.DeleteAllCalculationInfoElements();
                    calculationMgr.DeleteAllRadiositySolutionFileElements();
                    Doc.DeleteWorkingView(ElumToolsWorkingView.RenderViewSheet);
                    Doc.DeleteWorkingView(ElumToolsWorkingView.CalcPointsLayoutSheet);
                    Doc.DeleteCalcPointsFamilies();
                    Doc.DeleteAnalysisDisplayStyles();
                    CalcPointsPersistentDisplayManager.DeleteAllViewResultsInfo(Doc);
                    ExtensibleStorage.DeleteSchemasAndSchemaEntities(Doc);

                    // The using block disposes the parameter manager before the render preview
                    // view and the document info are removed, even if RemoveAllProjectParameters
                    // throws.
                    using (SharedParameterManager parameterMgr = new SharedParameterManager(Doc))
                    {
                        SharedParametersEnhancer enhancer = new SharedParametersEnhancer(Doc, parameterMgr);
                        parameterMgr.RemoveAllProjectParameters(enhancer);
                    }

                    Doc.DeleteWorkingView(ElumToolsWorkingView.RenderPreview);
                    //  Important to keep this last
                    ElumToolsDocumentInfo.Remove(Doc);

                    // Reaching this line means every deletion above completed, so the true result
                    // rests on that and not on the dialog.
                    return ConfirmCompletion();
                }
                catch (Exception ex)
                {
                    ex.Log("Could not remove ElumTools data from project.");
                    return false;
                }
            }
            return false;
        }

        bool ConfirmSanitization()
        {
            // Removal is offered only when exactly one document is loaded, so other open projects
            // and loaded links both block it.
            if (Doc.Application.Documents.Size == 1)
            {
                // The list is only shown to the user; it does not decide which deletions Sanitize
                // runs. Each item starts with a newline, so the first one sits on its own line
                // below the label.
                string listItems = "";
                listItems += Environment.NewLine + "    All " + ApplicationData.ProductNameId + " calculation results";
                listItems += Environment.NewLine + "    All " + ApplicationData.ProductNameId + " renderings";
                listItems += Environment.NewLine + "    All " + ApplicationData.ProductNameId + " project settings";
                listItems += Environment.NewLine + "    All " + ApplicationData.ProductNameId + " material mapping settings";
                listItems += Environment.NewLine + "    All " + ApplicationData.ProductNameId + " calc points families, types, and instances";
                listItems += Environment.NewLine + "    All " + ApplicationData.ProductNameId + " working views";
                listItems += Environment.NewLine + "    All " + ApplicationData.ProductNameId + " shared/project parameters";

                // The button's second string serves as its descriptive text, so the action is
                // spelled out on the Proceed button itself.
                var regMarkButton = new UI.TaskDialogButton("Proceed", "Remove all " + ApplicationData.ProductNameId + " data from the project:");
                var regMarkCancel = new UI.TaskDialogButton("Cancel");
                UI.TaskDialog td = new UI.TaskDialog(
                    "Remove ElumTools from Project",
                    new UI.TaskDialogLabel(
                        "Completely remove " + ApplicationData.ProductNameId + " from the project:",
                        Doc.ElumToolsInfo().ElumToolsDocumentNameId),
                    new UI.TaskDialogLabel(
                        "The following will be deleted from the project:",
                        listItems),
                        regMarkButton,
                        regMarkCancel);

                var result = td.Show();

                // The first custom button, Proceed, maps to Button1000; closing or cancelling the
                // dialog returns false.
                if (result == UI.TaskDialogResult.Button1000)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                // This dialog has no proceed button, so the branch only explains the requirement
                // and always returns false.
                UI.TaskDialog td = new UI.TaskDialog(
                    "Remove ElumTools from Project",
                    new UI.TaskDialogLabel(
                        "To remove all " + ApplicationData.ProductNameId + " data from the project:"),
                    new UI.TaskDialogLabel(
                        "All other projects must be closed.",
                        "Only one project may be open."),
                    new UI.TaskDialogLabel(
                        "All Revit links must be unloaded.",
                        "Only one project may be loaded." + Environment.NewLine
                        + "Links may be reloaded after " + ApplicationData.ProductNameId + " data is removed."));

                td.Show();

                return false;
            }
        }

        bool ConfirmCompletion()
        {
            // The dialog shows the document name id read from the document's ElumTools info.
            UI.TaskDialog td = new UI.TaskDialog(
                "Remove ElumTools from Project",
                new UI.TaskDialogLabel(
                    ApplicationData.ProductNameId + " has been removed from the project:",
                    Doc.ElumToolsInfo().ElumToolsDocumentNameId));

            var result = td.Show();

            // The dialog result is ignored, so completion always reports true.
            return true;
        }
    }
}
