/*
 * Turns elements into boundary elements and opens a new calculation for them in the calculation
 * viewer. The ElementInfo entry point sorts the created boundary elements into valid and invalid
 * ones. It stops if none are valid and may stop when some are invalid. The valid ones go to the
 * mode-based overload. Isolate builds and opens one environment per element, while Combine builds
 * a single environment for all of them. ExtractEnvironment builds each environment, and it first
 * stamps the shared export settings with a name and description.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Valrefen.Core;

using Autodesk.Revit.DB;


using Rvt = Autodesk.Revit.DB;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class CalculateBoundaryElements
{
    /// <summary>
    /// Each ExtractEnvironment call replaces this with the value returned by the With calls, so
    /// later calls start from the last name and description set.
    /// </summary>
    private HeliosExportSettings ExportSettings;

    public CalculateBoundaryElements(HeliosExportSettings exportSettings)
    {
        ExportSettings = exportSettings;
    }

    public bool Calculate(IEnumerable<ElementInfo> elements, CalculateMultipleElementsMode mode)
    {
        // Calculate
        var list = BoundaryElement.Create(elements, false).ToList();

        var validList = list.Where(b => b.IsValid()).ToList();
        var invalidList = list.Where(b => !b.IsValid()).ToList();

        if (validList.Count == 0)
        {
            RevitMessages.NoValidCalculationRegions(invalidList);
            return false;
        }

        // Reached only when at least one element is valid; a false result from the invalid-regions
        // message cancels the whole calculation.
        if (invalidList.Count > 0 && !RevitMessages.InvalidCalculationRegions(invalidList))
        {
            return false;
        }

        if (!Calculate(validList, mode))
        {
            return false;
        }

        return true;
    }

    private bool Calculate(BoundaryElement element)
    {
        if (element == null)
        {
            return false;
        }

        var env = ExtractEnvironment(new BoundaryElement[] { element });

        if (!HeliosExport.OpenCalculationViewerNewCalculation(env))
            return false;

        return true;
    }

    public bool Calculate(IEnumerable<BoundaryElement> elements, CalculateMultipleElementsMode mode)
    {
        if (elements.IsNullOrEmptyValrefen())
        {
            return false;
        }

        switch (mode)
        {
            case CalculateMultipleElementsMode.Isolate:

                // Each element is treated separately
                foreach (var element in elements)
                {
                    // Per-element results are ignored, so Isolate returns true even when some or
                    // all calculations fail to open.
                    Calculate(element);
                }
                break;

            case CalculateMultipleElementsMode.Combine:

                // One environment for all included elements
                var env = ExtractEnvironment(elements);

                if (!HeliosExport.OpenCalculationViewerNewCalculation(env))
                {
                    return false;
                }
                break;

            default:
                return false;
        }

        return true;
    }

    private HeliosExport ExtractEnvironment(IEnumerable<BoundaryElement> elements)
    {
        if (elements.IsNullOrEmptyValrefen())
            return null;

        try
        {
            Cursor.Current = Cursors.WaitCursor;

            // Fancy env names and descriptions. If there is more than 1 elem each is separated by ';'.
            string envName = elements.Count() == 1 ? elements.First().Name : "Combined";
            string envDescription = string.Join("; ", elements.Select(q => q.Name));

            ExportSettings = ExportSettings
                .WithEnviornmentName(envName)
                .WithEnvironmentDescription(envDescription);

            var export = HeliosExport.Create(ExportSettings);

            // This must be called for each time a new env is going to be created.
            if (!export.InitializeEnvironment())
            {
                return null;
            }

            export.AddEntities(elements);

            if (!export.FinalizeEnvironment())
            {
                return null;
            }

            return export;
        }
        finally
        {
            // Runs on every exit, including the early null returns, so the wait cursor is always
            // restored.
            Cursor.Current = Cursors.Default;
        }
    }
}
