/*
 * Declares two unrelated enums: export types numbered implicitly from zero, and surface types with
 * fixed explicit values.
 */
namespace Valrefen.Revit
{
    public enum SpatialElementExportType
    {
        None,
        Clipped,
        Boolean,
        BoundingElements,
        BoundingElementFaces,
        SpatialElementFaces,
        SubFaces,
        EnergyAnalysisModel
    }

    public enum SurfaceType
    {
        /// <summary>
        /// Explicit values stay stable if members are reordered.
        /// </summary>
        None = 0,
        Opaque = 1,
        OpaqueDoubleSided = 2,
        Translucent = 3,
        Transparent = 4
    }
}
