/*
 * Lists wireframe styles for luminous boxes, optionally with hidden lines or coordinates.
 */
namespace Valrefen.Helios
{
    public enum HR_LuminousBoxDisplayMode
    {
        Wireframe = 0,
        HiddenWireframe = 1,
        WireframeWithCoordinates = 2,
        HiddenWireframWithCoordinates = 3
    }
}
