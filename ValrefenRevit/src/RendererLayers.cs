namespace Valrefen.Revit;

/// <summary>
/// Line style ids of the layers that the calc points preview draws besides the points.
/// </summary>
public static class RendererLayers
{
    /// <summary>Geometry of the host view and element shown around the calc points.</summary>
    public const string AdditionalViewGeometry = "AdditionalViewGeometry";
}
