using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Valrefen.Core;

namespace Valrefen.Revit;

/// <summary>
/// Check model statistics after entity validation for missing calcuation points connections.
/// </summary>
[SupportedOSPlatform("windows")]
public class CalculationPointsValidationNotifier
{
    /// <summary>
    /// Check for missing calc point connections
    /// </summary>
    /// <param name="elements"></param>
    /// <param name="doc"></param>
    public void Validate(List<ElementInfo> elements, Document doc)
    {
        // A lazily evaluated result would be rebuilt on each enumeration; it is enumerated again
        // in the loop below.
        IEnumerable<BoundaryElement> boundaries = GetBoundaries(elements);

        // The gathered instances are not used by the check below.
        IEnumerable<CalcPointsDefinitionInstance> instances = GetAssociatedCalcPointsInstances(boundaries);

        foreach (BoundaryElement boundary in boundaries)
        {
            if (boundary.CalcPointsDefinitions.IsNullOrEmptyValrefen())
            {
                RevitMessages.AccessNonExistentCalcPoints(boundary);
            }
        }
    }

    /// <summary>
    /// Convert elements to boundaries
    /// </summary>
    /// <param name="elements"></param>
    /// <returns></returns>
    private IEnumerable<BoundaryElement> GetBoundaries(List<ElementInfo> elements)
    {
        // The second argument is passed as false; its meaning is set by BoundaryElement.Create.
        return BoundaryElement.Create(elements, false);
    }

    /// <summary>
    /// Get all calcualtion point instances from a collection of boundaries
    /// </summary>
    /// <param name="boundaries"></param>
    /// <returns></returns>
    private IEnumerable<CalcPointsDefinitionInstance> GetAssociatedCalcPointsInstances(IEnumerable<BoundaryElement> boundaries)
    {
        List<CalcPointsDefinitionInstance> instances = [];
        foreach (var boundary in boundaries)
        {
            instances.AddValrefen(boundary.CalcPointsDefinitions);
        }

        // Distinct uses the instance type's equality, which is reference equality unless that type
        // overrides it.
        return instances.Distinct().WhereNotNullValrefen();
    }
}
