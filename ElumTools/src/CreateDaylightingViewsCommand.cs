/*
 * Shows a daylighting-view settings dialog and, when it is confirmed, has a DaylightViewCreator
 * build the interior and exterior views inside one Revit transaction, using the names typed into
 * the dialog. After the transaction it opens both views. Execute returns Failed when the document
 * handles are missing, when the dialog is not accepted, or when the transaction wrapper reports
 * failure. CreateDefaultViews is a separate helper that builds two isometric 3D views directly and
 * stores them in the ExteriorView and InteriorView fields.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using Valrefen.Core;
using Valrefen.Revit;
using Valrefen.Revit.SelectionFilters;
using Microsoft.VisualBasic;
using System.Linq;
using System.Windows.Forms;

namespace ElumTools;

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
[Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual)]
public class CreateDaylightingViewsCommand : ElumToolsProjectCommand
{
    /// <summary>
    /// Overrides the base command's check to false, so no active graphical view is required.
    /// </summary>
    protected override bool RequiresActiveGraphicalView => false;

    /// <summary>
    /// These fields are set only by CreateDefaultViews. Execute reads the creator's views instead.
    /// </summary>
    View3D ExteriorView;
    View3D InteriorView;

    public override Result Execute()
    {
        if (Doc is null || UIDoc is null)
        {
            RevitMessages.NullReferenceDetected("Document or UIDocument");
            return Result.Failed;
        }

        var settings =  ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.DaylightViews);


        // The creator is built before the dialog so that its ExteriorView and InteriorView are
        // still reachable after the transaction finishes.
        var creator = new DaylightViewCreator(Doc);




        // The transaction lambda reads the form's text boxes, so the transaction must run inside
        // this using block, before the form is disposed.
        using (CreateDaylightViewsForm form = new CreateDaylightViewsForm(settings))
        {
            var result = form.ShowDialog();


            if (result == DialogResult.OK)
            {

                // If the transaction fails the creator's views may be missing, so the command stops
                // before they are activated below.
                if (!RevitTransactionWrapper.InvokeTransaction(Doc,
                    () => creator.CreateDaylightViews(form.txtInteriorViewName.Text, form.txtExteriorViewName.Text),
                    "Create Daylighting Views Command",
                    "Could Not Create Daylighting Views"))
                {
                    return Result.Failed;
                }

                // Setting the exterior view first and then the interior view opens both, and
                // leaves the interior view active.
                UIDoc.ActiveView = creator.ExteriorView.View;
                UIDoc.ActiveView = creator.InteriorView.View;




                return Result.Succeeded;
            }
        }


        // Cancelling or closing the dialog also returns Failed, not Cancelled.
        return Result.Failed;
    }




    void CreateDefaultViews()
    {
        var pCollector = new FilteredElementCollector(Doc)
            .OfClass(typeof(ViewFamilyType));

        // First throws InvalidOperationException if the document has no three-dimensional view
        // family type.
        Element element = pCollector.Where(x =>
        ((ViewFamilyType)x).ViewFamily == ViewFamily.ThreeDimensional).First();


        View3D view = View3D.CreateIsometric(Doc, element.Id);
        view.Name = "ElumTools_ExteriorGeometry";

        // Clearing the template keeps a view template from controlling the new view's settings.
        view.ViewTemplateId = ElementId.InvalidElementId;

       // The DaylightViewType shared parameter tags each view as "Exterior" or "Interior".
       view.SharedParameter(SharedParameter.DaylightViewType).Set("Exterior");

        ExteriorView = view;


        view = View3D.CreateIsometric(Doc, element.Id);
        view.Name = "ElumTools_InteriorGeometry";

        view.ViewTemplateId = ElementId.InvalidElementId;
        
        view.SharedParameter(SharedParameter.DaylightViewType).Set("Interior");

        InteriorView = view;


    }
}
