/*
 * Runs a calculation on the boundary elements a subclass selects. It checks the document and
 * design options, filters the selection and asks how to treat several elements. It then builds
 * HeliosExportSettings, runs the grid check and hands the list to CalculateBoundaryElements.
 * Subclasses only supply SelectBoundaryElements.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;
using ElumTools;
using Properties = ElumTools.Properties;

namespace ElumTools;

[SupportedOSPlatform("windows")]
[TransactionAttribute(TransactionMode.Manual)]
public abstract class CalculateBoundariesBaseCommand : CalculateBaseCommand
{
    protected abstract IEnumerable<ElementInfo?> SelectBoundaryElements();
        
    protected override Result ExecuteCalculation()
    {
        if(Doc is null)
        {
            RevitMessages.NullReferenceDetected("Document");
            return Result.Failed;
        }

        var validDoc = RevitMessages.ValidateDesignOptionDefect(Doc!);
        if(!validDoc) return Result.Cancelled;        

        // Null sequences, null entries and entries without an Element are all removed. The list is
        // materialized so that Count and GetEnviornmentName see the same items.
        var validElements = SelectBoundaryElements()
            .EmptyIfNullValrefen()
            .WhereNotNullValrefen()
            .Where(e => e.Element is not null)
            .ToList();

        if(!validElements.IsNullOrEmptyValrefen())
        {
            // The mode is chosen from the element count, and Cancel stops before any export
            // settings are built.
            CalculateMultipleElementsMode mode = RevitMessages.GetCalculateMultipleElementsMode(validElements.Count);
            if(mode == CalculateMultipleElementsMode.Cancel) return Result.Cancelled;

            HeliosExportSettings parameters = new(
                Doc!, 
                Links, 
                Phase, 
                ApplicationData.Settings!.Calculation, 
                GetEnviornmentName(validElements),
                GetEnviornmentName(validElements),
                CalculationMode,
                LightComponent);

            CalculationPointsValidationNotifier gridNotifier = new();
            // The grid check runs before the calculation, and its outcome does not stop the
            // calculation here.
            gridNotifier.Validate(validElements, Doc!);

            CalculateBoundaryElements calculate = new(parameters);
            
            bool isCalculated = calculate.Calculate(validElements, mode);

            if(isCalculated) 
            {
                return Result.Succeeded;
            }
            else
            {
                return Result.Failed;
            }
        }
        else return Result.Cancelled;        
    }

    protected override string GetEnviornmentName(List<ElementInfo?> elements)
    {
        // ExecuteCalculation passes only a non-empty list whose entries have Elements, so
        // First().Element is set. A single room named Office gives Office, and three elements give
        // Combined.
        if(elements.Count == 1)
        {
            return elements.First().Element!.Name;
        }
        else
        {
            return "Combined";
        }
    }
}
