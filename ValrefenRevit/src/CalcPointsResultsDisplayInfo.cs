using System.Collections.Generic;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;
using Valrefen.Core;

namespace Valrefen.Revit;

/// <summary>
/// Information about the instance, used to query for display in a <see cref="View"/>.
/// </summary>
[SupportedOSPlatform("windows")]
public class CalcPointsResultsDisplayInfo
{
    /// <summary>
    /// Create a new <see cref="CalcPointsResultsDisplayInfo"/> instance
    /// </summary>
    /// <param name="view">The view associated with the display information.</param>
    /// <param name="instance">The calculation points instance stored in the view.</param>
    /// <param name="primitives">DirectContext3D primitives</param>
    public CalcPointsResultsDisplayInfo(View view, CalcPointsDefinitionInstance instance, List<int> primitives)
    {
        // The instance and its Instance must be non-null, or the constructor throws.
        CalcPointsUniqueId = instance.Instance.UniqueId;
        ViewUniqueId = view.UniqueId;
        Primitives = primitives;
    }

    /// <summary>
    /// Create a new <see cref="CalcPointsResultsDisplayInfo"/> instance without geometry information
    /// </summary>
    /// <param name="view">The view associated with the display information.</param>
    /// <param name="instance">The calculation points instance stored in the view.</param>
    public CalcPointsResultsDisplayInfo(View view, CalcPointsDefinitionInstance instance)
    {
        // Leaves Primitives as the empty default; this form is used only to build the Key for
        // lookups and removal.
        CalcPointsUniqueId = instance.Instance.UniqueId;
        ViewUniqueId = view.UniqueId;
    }

    /// <summary>
    /// Unique id of the calc points instance that the geometry represents.
    /// </summary>
    public string CalcPointsUniqueId { get; set; }

    /// <summary>
    /// Unique id of the view that the geometry belongs to.
    /// </summary>
    public string ViewUniqueId { get; set; }

    /// <summary>
    /// References to the geometry that has been created for display in the view (DirectContext3D).
    /// </summary>
    public List<int> Primitives { get; set; } = [];

    /// <summary>
    /// Key for <see cref="CalcPointsTransientDisplayManager"/> data structure.
    /// </summary>
    public string Key => $"{CalcPointsUniqueId}_{ViewUniqueId}";
}
