namespace Valrefen.Helios
{
    public enum MeshOverlayMode
    {
        /// <summary>No mesh overlay</summary>
        None = 0,
        /// <summary>Mesh generated before calculations. All polygons are overlayed with 0 or unfilled value</summary>
        Default = 1,
        /// <summary>DO NOT USE. CAN TRIGGER KERNEL ERROR OR CORRUPTION. Mesh generated after calculations. The calculated mesh elements are overlayed</summary>
        PatchElement = 2,
        /// <summary>Mesh generated after calculations. The calculated mesh elements are overlayed with calculated values and colors applied</summary>
        FalseColor = 3
    }
}
