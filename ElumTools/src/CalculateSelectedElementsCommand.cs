/*
 * Runs a lighting calculation on the current selection. When elements are selected, it builds an
 * export from the document, links, phase and stored calculation settings, adds the selection, and
 * opens the calculation viewer. An empty selection shows a dialog and cancels instead.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Valrefen.Revit;
using Valrefen.UI;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using TaskDialog = Autodesk.Revit.UI.TaskDialog;

namespace ElumTools
{
    [SupportedOSPlatform("windows")]
    [Transaction(TransactionMode.Manual)]
    public class CalculateSelectedElementsCommand : CalculateBaseCommand
    {
      protected override Result ExecuteCalculation()
      {      
        // An empty selection never reaches the export and returns Cancelled, not Failed.
        if (SelectedElements.Count > 0)
        {
          HeliosExport heliosExport = ExportEnvironment();
          
          if (HeliosExport.OpenCalculationViewerNewCalculation(heliosExport, false))
            return Result.Succeeded;
          else
            return Result.Failed;
        } 
        else
        {
          TaskDialog.Show("Calculate Selected Elements".LocalizeOrDefault(),"No elements were selected".LocalizeOrDefault() + ".", TaskDialogCommonButtons.Close);

          return Result.Cancelled;
        }

      }
      
      /// <summary>
      /// The element list is ignored, so passing null gives the same name.
      /// </summary>
      protected override string GetEnviornmentName(List<ElementInfo> elements)
      {
        return "Selected Elements".LocalizeOrDefault();
      }

      private HeliosExport ExportEnvironment()
      {    
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
        
        // Only spatial elements feed the description text, while every selected element is
        // exported below.
        var spatialElementInfos = SelectedElements.Where(e => e.Element is Autodesk.Revit.DB.SpatialElement).ToList();
        
        // For example, two rooms named Office and Hall give "Office; Hall".
        string elementsInfoString = string.Join("; ", spatialElementInfos.Select(q => q.Element.Name));
        CalculationSettings calcSettings = ApplicationData.Settings.Calculation;
        
        var view3d = Doc.FindOrCreateWorkingView3d(ElumToolsWorkingView.Selection, Phase);
        var projectInfoView = Doc.ProjectInformationElumTools();

        HeliosExportSettings exportSettings = new HeliosExportSettings(Doc, Links, Phase, calcSettings,GetEnviornmentName(null), elementsInfoString, CalculationMode, LightComponent);

        var heliosExport = HeliosExport.Create(exportSettings);
        // Entities are added only between initialization and finalization, and a failure in either
        // step returns null.
        if (!heliosExport.InitializeEnvironment())
          return null;

        heliosExport.AddEntities(SelectedElements);

        if (!heliosExport.FinalizeEnvironment())
          return null;

        System.Windows.Forms.Cursor.Current = Cursors.Default;

        return heliosExport;
      }
    }

}
