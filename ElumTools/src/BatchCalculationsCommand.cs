/*
 * Revit command for batch calculations. It checks that a document is open, builds the repository,
 * service and result processor for that document, and checks design options. It then shows the
 * batch manager form through its presenter and passes the chosen boundaries to the result
 * processor, whose return value becomes the command result. A null selection from the presenter is
 * reported as a user cancellation.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using ElumTools.Revit.Commands.Calculate.BatchCalculator;
using Valrefen.Revit;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;

namespace ElumTools
{
    [SupportedOSPlatform("windows")]
    [Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    public class BatchCalculationsCommand : CalculateBaseCommand
    {
        /// <summary>
        /// These fields are assigned on each run by InitializeServices, which must run before
        /// GetBoundarySelection because the form and presenter use the same repository and service.
        /// </summary>
        private SpatialElementsService spatialService;
        private SpatialElementRepository spatialRepository;
        private BatchCalculationManagerPresenter selectionPresenter;
        private BatchCalculationResultProcessor resultProcessor;

        protected override string GetEnviornmentName(List<ElementInfo> elements)
        {
            return HasSingleElement(elements)
                ? elements.First().Element.Name
                : "Batch calculations";
        }

        protected override Autodesk.Revit.UI.Result ExecuteCalculation()
        {
            // This is checked before InitializeServices because every service is built from Doc.
            if (Doc is null || UIDoc is null)
            {
                RevitMessages.NullReferenceDetected("Document or UIDocument");
                return Autodesk.Revit.UI.Result.Failed;
            }

            InitializeServices();

            // A false result from the design option check ends the command as Cancelled rather
            // than Failed.
            if (!IsDesignOptionValid())
            {
                return Autodesk.Revit.UI.Result.Cancelled;
            }

            var boundarySelection = GetBoundarySelection();
            if (boundarySelection is null)
            {
                RevitMessages.UserCancelledOperation();
                return Autodesk.Revit.UI.Result.Cancelled;
            }

            if (resultProcessor is null)
            {
                RevitMessages.NullReferenceDetected("Result Processor");
                return Autodesk.Revit.UI.Result.Failed;
            }

            return resultProcessor.ProcessAndLaunch(boundarySelection);
        }

        private void InitializeServices()
        {
            spatialRepository = new SpatialElementRepository(Doc);
            spatialService = new SpatialElementsService(spatialRepository, Doc);
            resultProcessor = new BatchCalculationResultProcessor(Doc, Links, Phase, spatialService);
        }

        private bool HasSingleElement(List<ElementInfo> elements)
        {
            return elements.Count == 1;
        }

        private bool IsDesignOptionValid()
        {
            return RevitMessages.ValidateDesignOptionDefect(Doc);
        }

        private BoundarySelectionResult GetBoundarySelection()
        {
            // The form and presenter reference each other: the presenter is built with the form
            // and then assigned to the form's Presenter property before Initialize loads the
            // groups.
            var view = new BatchCalculationsManagerForm(UIDoc, spatialRepository, spatialService);
            selectionPresenter = new BatchCalculationManagerPresenter(view, spatialService);
            view.Presenter = selectionPresenter;
            selectionPresenter.Initialize();

            return selectionPresenter.ManageBoundarySelection(UIDoc);
        }
    }
}
