/*
 * Runs an annual daylight simulation on boundary elements that a subclass chooses. The abstract
 * base drops null entries from that choice and asks the user how to handle several elements. It
 * then builds Helios export settings and hands the elements to CalculateBoundaryElements, turning
 * its boolean result into a Revit command result. The concrete command first converts the elements
 * already selected in Revit into boundary elements. When none of them convert, it prompts the user
 * to pick one in the document.
 */
using Valrefen.Core;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Revit;
using Valrefen.WeatherData;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using static Valrefen.Core.MiscellaneousExtensions;

namespace ElumTools
{
    [SupportedOSPlatform("windows")]
    [Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    public abstract class AnnualDaylightSimulationBaseCommand : CalculateBaseCommand
    {
        /// <summary>
        /// Subclasses supply the candidate elements; a null or empty result makes the command
        /// return Cancelled.
        /// </summary>
        protected abstract IEnumerable<ElementInfo> SelectBoundaryElements();

        protected override Autodesk.Revit.UI.Result ExecuteCalculation()
        {
            // EmptyIfNull and WhereNotNull let a subclass return null or include null entries
            // without failing, and ToList fixes the count that the mode prompt receives.
            var selectedElements = SelectBoundaryElements().EmptyIfNullValrefen().WhereNotNullValrefen().ToList();

            if (selectedElements.IsNullOrEmptyValrefen())
            {
                return Autodesk.Revit.UI.Result.Cancelled;
            }

            // The user is asked how to treat the given number of elements; choosing Cancel ends
            // the command as Cancelled rather than Failed.
            var calculationMode = RevitMessages.GetCalculateMultipleElementsMode(selectedElements.Count);
            if (calculationMode == Valrefen.Revit.CalculateMultipleElementsMode.Cancel) return Autodesk.Revit.UI.Result.Cancelled;

            var exportSettings = new HeliosExportSettings(Doc, Links, Phase, ApplicationData.Settings.Calculation,
                GetEnviornmentName(selectedElements), "Annual Daylight Simulation", CalculationMode, LightComponent);

            var calculateBoundaryElements = new CalculateBoundaryElements(exportSettings);
            var success = calculateBoundaryElements.Calculate(selectedElements, calculationMode);

            return success ? Autodesk.Revit.UI.Result.Succeeded : Autodesk.Revit.UI.Result.Failed;
        }

        protected override string GetEnviornmentName(List<ElementInfo> elements)
        {
            // One element names the environment after that element, while two or more elements all
            // share the name "Combined".
            return elements.Count == 1 ? elements.First().Element.Name : "Combined";
        }
    }

    [SupportedOSPlatform("windows")]
    [Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    public class AnnualDaylightSimulationCommand : AnnualDaylightSimulationBaseCommand
    {
        protected override IEnumerable<ElementInfo> SelectBoundaryElements()
        {
            // Elements already selected in Revit are tried first; if none convert, the user picks
            // a single boundary element, and an aborted pick is removed by WhereNotNull, leaving
            // an empty sequence.
            var boundaryElements = BoundaryElement.Create(SelectedElements, false);
            if (boundaryElements.IsNullOrEmptyValrefen())
                boundaryElements = new[] { SelectionExtensions.SelectBoundaryElement(UIDoc) }.WhereNotNullValrefen();

            // Each boundary element is mapped back to its ElementInfo, which is what the base
            // class works with.
            return boundaryElements?.Select(b => b.Element);
        }
    }
}
