/*
 * Turns element wrappers into boundary elements, keeps the valid ones and packages them into
 * environments through HeliosExport. The public entry point reports invalid boundaries through
 * RevitMessages and can stop there, then passes the valid ones to the boundary overload. That
 * overload builds either one environment per element or a single combined one. Each environment is
 * named from GroupName, a lone element's name or "Combined", and described by the joined element
 * names.
 */
using Autodesk.Revit.DB;
using System;
using Valrefen.Core;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

/// <summary>
/// This class was created to package some code (Currently only in Room tab) that exports elements to an environment file.
/// It will take a list of elements, create boundary elements, split them into valid and invalid lists, exporting the valid list in isolate or combined mode.
/// </summary>
[SupportedOSPlatform("windows")]
public class ExportBoundaryElements
{
    private HeliosExportSettings ExportSettings { get; set; }
    /// <summary>
    /// When set, GroupName overrides the name of every environment built, including each one in
    /// Isolate mode.
    /// </summary>
    public string GroupName { get; set; }

    public ExportBoundaryElements(HeliosExportSettings exportSettings)
    {
        this.ExportSettings = exportSettings;
    }

    public HeliosExport Export(IEnumerable<ElementInfo> elements, CalculateMultipleElementsMode mode)
    {
        List<BoundaryElement> validExport = BoundaryElement.Create(elements).ToList();

        List<BoundaryElement> validForExport = validExport.Where(b => b.IsValid()).ToList();
        List<BoundaryElement> invalid = validExport.Where(b => !b.IsValid()).ToList();

        // With no valid boundary, the invalid ones are reported and nothing is exported.
        if (validForExport?.Count == 0)
        {
            RevitMessages.NoValidCalculationRegions(invalid, "The set does not contain any valid boundaries and will not be exported for calculation.");
            return null;
        }

        if (invalid?.Count > 0)
        {
            // When some boundaries are invalid, export goes on only if InvalidCalculationRegions
            // returns true.
            bool flag = RevitMessages.InvalidCalculationRegions(invalid, false, "The set containing these invalid boundaries will not be exported for calculation.");
            if (!flag) return null;
        }

        return this.Export(validForExport, mode);
    }
    /// <summary>
    /// In Isolate mode each element is exported on its own and the last successful environment
    /// is returned.
    /// </summary>
    public HeliosExport Export(IEnumerable<BoundaryElement> elements, CalculateMultipleElementsMode mode)
    {
        if (elements.IsNullOrEmptyValrefen()) return null;

        switch (mode)
        {
            case CalculateMultipleElementsMode.Isolate:
                // Each element gets its own environment; failed ones are skipped and only the last
                // success is returned, so with three elements where the third fails, the second
                // one's export comes back.
                HeliosExport result = null;
                foreach (var item in elements)
                {
                    var env = this.ExtractEnvironment([item]);
                    if (env != null) result = env;
                }
                return result;

            case CalculateMultipleElementsMode.Combine:
                return this.ExtractEnvironment(elements);

            default:
                return null;
        }
        return null;
    }

    private string GetEnvironmentName(IEnumerable<BoundaryElement> elements)
    {
        string name = null;
        if (!string.IsNullOrEmpty(this.GroupName))
        {
            name = this.GroupName;
        }
        else if (elements.Count() == 1)
        {
            name = elements.First().Name;
        }
        else
        {
            name = "Combined";
        }
        return name;
    }
    private HeliosExport ExtractEnvironment(IEnumerable<BoundaryElement> elements)
    {
        if (elements.IsNullOrEmptyValrefen()) return null;

        try
        {
            // Change Cursor
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            string name = this.GetEnvironmentName(elements);
            string description = String.Join("; ", elements.Select(q => q.Name));

            // The field is reassigned to the result, so the next environment starts from these
            // settings; each call sets the name and description again.
            this.ExportSettings = this.ExportSettings
                .WithEnviornmentName(name)
                .WithEnvironmentDescription(description);

            HeliosExport export = HeliosExport.Create(this.ExportSettings);

            // A failed initialize or finalize step returns null, and the finally block restores
            // the default cursor on every exit, including exceptions.
            if (!export.InitializeEnvironment()) return null;

            export.AddEntities(elements);

            if (!export.FinalizeEnvironment()) return null;

            return export;
        }
        finally
        {
            // Return to default
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
    }
}
